/// <summary>
/// Holds card details and an address as two plain properties, with no checks.
/// </summary>
internal sealed class PaymentDetails
{
    private CardDetails creditCard;
    private FieldCollection address;

    public CardDetails CreditCard
    {
        get { return creditCard; }
        set { creditCard = value; }
    }

    public FieldCollection Address
    {
        get { return address; }
        set { address = value; }
    }
}
