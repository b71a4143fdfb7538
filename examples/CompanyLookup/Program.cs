using System;
using QuavaLix;

// Example of 008_QuavaLix: looks up each tax code given on the command line.
// The API's address is the appSetting CompanyServiceUrl in CompanyLookup.exe.config.
class Program
{
    static void Main(string[] args)
    {
        foreach (var taxCode in args)
        {
            var company = new CompanyByTax(taxCode);
            company.GetInfo();
            Console.WriteLine($"{taxCode}: {company.fullName} | {company.address} | {company.phone} | {company.email} | {company.GetMessage()}");
        }
    }
}
