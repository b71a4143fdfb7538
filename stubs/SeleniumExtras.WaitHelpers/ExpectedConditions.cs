// Stand-in for ExpectedConditions of DotNetSeleniumExtras.WaitHelpers (not served): the two
// conditions 003_MonitorSUGEF hands to WebDriverWait.Until.
using System;
using OpenQA.Selenium;

namespace SeleniumExtras.WaitHelpers
{
    public static class ExpectedConditions
    {
        /// <summary>The element found by the locator once it is displayed; null (keep waiting) while it is hidden or stale.</summary>
        public static Func<IWebDriver, IWebElement> ElementIsVisible(By locator)
        {
            return driver =>
            {
                try
                {
                    var element = driver.FindElement(locator);
                    return element.Displayed ? element : null;
                }
                catch (StaleElementReferenceException)
                {
                    return null;
                }
            };
        }

        /// <summary>The element found by the locator once it is displayed and enabled.</summary>
        public static Func<IWebDriver, IWebElement> ElementToBeClickable(By locator)
        {
            return driver =>
            {
                var element = ElementIsVisible(locator)(driver);
                return element != null && element.Enabled ? element : null;
            };
        }
    }
}
