using System;
using System.IO;
using Xunit;

namespace Security.Tests.QuavaLix
{
    // Through the example CompanyLookup.exe, whose CompanyServiceUrl is http://127.0.0.1:18008.
    public class CompanyByTaxTests
    {
        const string Companies = @"{""0101234567"": {""name"": ""Cong ty Song Hong"", ""address"": ""12 Hang Bai, Ha Noi"", ""phone"": ""024 3825 1111"", ""email"": ""info@songhong.example""},
            ""0309876543"": {""name"": ""Cong ty Ben Thanh"", ""address"": ""5 Le Loi, TP HCM"", ""phone"": ""028 3822 2222"", ""email"": ""lienhe@benthanh.example""}}";

        static string Lookup(string password, string taxCodes)
        {
            var companies = Path.Combine(TestEnv.NewTempDir(), "companies.json");
            File.WriteAllText(companies, Companies);
            using (var server = TestEnv.StartServer("company.py", $"--port 18008 --companies {companies} --user YOUR_USERNAME --password {password}", 18008))
            {
                try
                {
                    return TestEnv.Run("CompanyLookup.exe", taxCodes).Output;
                }
                finally { server.Kill(); server.WaitForExit(); }
            }
        }

        [Fact]
        public void ReturnsTheCompanyOfEachTaxCode()
        {
            var output = Lookup("YOUR_PASSWORD", "0101234567 0309876543");
            Assert.Contains("0101234567: Cong ty Song Hong | 12 Hang Bai, Ha Noi | 024 3825 1111 | info@songhong.example | " + Environment.NewLine, output);
            Assert.Contains("0309876543: Cong ty Ben Thanh | 5 Le Loi, TP HCM | 028 3822 2222 | lienhe@benthanh.example | ", output);
        }

        [Fact]
        public void UnknownTaxCodeAndRefusedLoginGiveTheErrorMessage()
        {
            Assert.Contains("9999999999:  |  |  |  | Unexpected character", Lookup("YOUR_PASSWORD", "9999999999"));
            Assert.Contains("0101234567:  |  |  |  | Unexpected character", Lookup("wrong", "0101234567"));
            Assert.Contains("0101234567:  |  |  |  | No response from service", TestEnv.Run("CompanyLookup.exe", "0101234567").Output);
        }
    }
}
