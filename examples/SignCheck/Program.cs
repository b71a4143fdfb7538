using System;
using JalneTo;

namespace SignCheck
{
    /// <summary>
    /// Example: checks the XML signature with that Id in a signed file (JalneTo.CertFinder).
    /// Arguments: file.xml signatureId [sellerTaxCode]
    /// </summary>
    static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("usage: SignCheck.exe file.xml signatureId [sellerTaxCode]");
                return 2;
            }
            var info = new CertFinder(args[0]).CheckSignInfo(args[0], args[1], checkTaxCode: args.Length > 2 ? args[2] : "");
            Console.WriteLine("Valid: " + info.isValidSign);
            Console.WriteLine("Signer: " + info.signCompanyName);
            Console.WriteLine("Tax number: " + info.signTaxNumber);
            Console.WriteLine("Error: " + info.signErr);
            Console.WriteLine(info.data);
            Console.WriteLine(info.message);
            return info.isValidSign ? 0 : 1;
        }
    }
}
