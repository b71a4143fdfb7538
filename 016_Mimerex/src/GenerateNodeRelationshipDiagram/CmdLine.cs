namespace Mimerex.GenerateNodeRelationshipDiagram
{
	class CmdLine : CommandLine.CmdLine
	{
		public CmdLine()
		{
			AddParam("conn", 0);
			AddParam("nodeid", 1);
			AddParam("mode", 2);
		}

		/// <summary>
		/// Indexes the parameters by enum; the enum values must match the positions given to
		/// AddParam.
		/// </summary>
		public CommandLine.CmdLine.CmdLineParameter this[CmdParam cmdParam]
		{
			get
			{
				return base[(int)cmdParam];
			}
		}
	}
}
