namespace Mimerex.GenerateNodeRelationshipDiagram.CommandLine
{
	/// <summary>
	/// The command-line parser of the Mimerex console tools (Mimerex.CmdLine); switch names match
	/// without case, as the help text writes them (/Conn, /NodeId, /Mode).
	/// </summary>
	class CmdLine : Mimerex.CmdLine
	{
	}
}

namespace Mimerex.GenerateNodeRelationshipDiagram
{
	/// <summary>
	/// The switch ids, as CmdLine registers them with AddParam.
	/// </summary>
	enum CmdParam
	{
		Conn = 0,
		NodeId = 1,
		Mode = 2,
	}
}
