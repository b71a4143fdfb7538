/// <summary>
/// Takes seven values in turn from the scanner's operand stack, calls arrx on it, then adds two
/// curves: the first from values one to four, the second from values five to seven, with the other
/// offsets zero.
/// </summary>
internal sealed class FrameWriter : PathBuilder3
{
	public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 scanner)
	{
		int minLength = scanner.GetOperandStack().arsc();
		int optimalWidth = scanner.GetOperandStack().arsc();
		int maxLength = scanner.GetOperandStack().arsc();
		int minEntropy = scanner.GetOperandStack().arsc();
		int optimalEntropy = scanner.GetOperandStack().arsc();
		int maxEntropy = scanner.GetOperandStack().arsc();
		int optimalLines = scanner.GetOperandStack().arsc();
		scanner.GetOperandStack().arrx();
		PathBuilder3.AddCurve(scanner, minLength, 0, optimalWidth, maxLength, minEntropy, 0);
		PathBuilder3.AddCurve(scanner, optimalEntropy, 0, maxEntropy, 0, optimalLines, 0);
	}
}
