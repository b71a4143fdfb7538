using System;
using Microsoft.VisualBasic;
using Newtonsoft.Json.Linq;
using RestSharp;
using RestSharp.Authenticators;

namespace QuavaLix
{
    //Lay thong tin Business theo MST
    public class CompanyByTax
    {
        
        #region Class

        //Constructor
        public CompanyByTax(string taxCode)
        {
            _taxCode = taxCode;
        }
        #endregion

        #region  Function--------------------------------------------
        //Get Infor business by API
        public void GetInfo()
        {
            // Whitespace-only codes are rejected here and never sent; a rejected call leaves the
            // fields unchanged.
            if (string.IsNullOrWhiteSpace(_taxCode))
            {
                _message = "TaxCode Empty";
            }
            else
            {
                GetWSSelf();
            }
        }

        //Get Message
        public string GetMessage()
        {
            return _message;
        }

        //Service by website thongtindoanhnghiep.co
        private bool GetWSThongtindoanhnghiepdotCo()
        {
            string baseUrlAPI = @"https://thongtindoanhnghiep.co";
            string apiRequest = "/api/company/" + _taxCode;

            //Goi Webservice
            RestSharp.RestRequest request = new RestRequest(apiRequest, Method.GET);
            var client = new RestClient(baseUrlAPI);
            IRestResponse response = client.Execute(request);
            string jsonResponse = response.Content;

            //Result empty => return false
            if (string.IsNullOrEmpty(jsonResponse)) return false;

            try
            {
                //Convert to Json Object
                JObject company = JObject.Parse(jsonResponse);
                // Parse throws rather than returning null on bad JSON, so failures go to the
                // catch.
                if (company == null) return false;

                // GetValue returns null for a missing key, so ToString throws and the catch
                // records the message.
                fullName = company.GetValue("Title").ToString();
                address = company.GetValue("DiaChiCongTy").ToString();
                return true;

            }
            catch (Exception ex)
            {
                _message = ex.Message;
                return false;
            }
        }

        //Service self
        private bool GetWSSelf()
        {
            //Auth account 
            string username = @"YOUR_USERNAME";
            string password = @"YOUR_PASSWORD";

            //Base URL 
            string baseUrlAPI = System.Configuration.ConfigurationManager.AppSettings["CompanyServiceUrl"] ?? @"https://api.company-service.example";
            string apiRequest = "api/comp";

            //Goi Webservice
            RestSharp.RestRequest request = new RestRequest(apiRequest, Method.POST);
            // Sent as JSON {"taxno": "<code>"} with basic authentication set on the client below.
            request.AddJsonBody(new { taxno = _taxCode });

            //Set client-request
            var client = new RestClient(baseUrlAPI);
            client.Authenticator = new HttpBasicAuthenticator(username, password);
            IRestResponse response = client.Execute(request);
            string jsonResponse = response.Content;

            //Result empty => return false
            if (string.IsNullOrEmpty(jsonResponse))
            {
                _message = "No response from service";
                return false;
            }

            try
            {
                //Convert to Json Object
                JObject company = JObject.Parse(jsonResponse);
                // The success flag is compared as text: JToken "True" against bool.ToString()
                // "True". A missing "isSuccess" throws and lands in the catch; an unsuccessful
                // reply sets the message and returns false, leaving the fields at their previous values.
                if (company["isSuccess"].ToString() == true.ToString())
                {
                    // Any missing key under "data" throws, and fields assigned before it keep
                    // their new values while the rest stay as before.
                    fullName = company["data"]["name"].ToString();
                    address = company["data"]["address"].ToString();
                    phone = company["data"]["phone"].ToString();
                    email = company["data"]["email"].ToString();
                }
                else
                {
                    _message = "Lookup unsuccessful";
                    return false;
                }
                return true;
            }
            catch (Exception ex)
            {
                // The exception text becomes the message for GetMessage.
                _message = ex.Message;
                return false;
            }
        }


        #endregion

        #region Variables----------------------------------------------
        public string fullName = "";
        public string address = "";
        public string phone = "";
        public string email = "";
        /// <summary>
        /// Never filled by either lookup; stays empty.
        /// </summary>
        public string bankAccount = "";

        private string _taxCode = "";
        private string _message = "";

        #endregion
    }

}
