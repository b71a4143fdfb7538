/*
 * Registers the conn, nodeid and mode switches with the base parser and lets callers read each
 * parsed parameter by CmdParam.
 */
namespace Mimerex.GenerateNodeRelationshipDiagram
{
	class CmdLine : CommandLine.CmdLine
	{
		public CmdLine()
		{
			AddParam("conn", (int)CmdParam.Conn);
			AddParam("nodeid", (int)CmdParam.NodeId);
			AddParam("mode", (int)CmdParam.Mode);
		}

		public CommandLine.CmdLine.CmdLineParameter this[CmdParam cmdParam]
		{
			get
			{
				return base[(int)cmdParam];
			}
		}
	}
}
