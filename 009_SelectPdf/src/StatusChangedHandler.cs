/*
 * Public event-handler signature taking the sender and a PayloadEventArgs argument.
 */
#nullable disable
public delegate void StatusChangedHandler(object sender, PayloadEventArgs e);
