using MonitorSUGEF.classes.Services.Gaudi;
using OpenQA.Selenium;
using System;
using System.Security.Cryptography.X509Certificates;
using System.Threading.Tasks;

namespace MonitorSUGEF.classes
{
    // Coordina los drivers, el login CIC y el bootstrap del firmador.
    internal partial class Utils
    {
        // <summary>
        // Crea o reutiliza los drivers CIC solicitados y cierra los slots sobrantes.
        // </summary>
        // <param name="pCert">Certificado del firmador activo.</param>
        // <param name="pPinValue">PIN del token para completar el login CIC.</param>
        // <param name="numHilos">Cantidad de slots necesarios (limitado a 16).</param>
        // <returns>True cuando se completo algun login CIC; False en caso contrario.</returns>
        public async static Task<Boolean> CrearInstanciasDriver(X509Certificate2 pCert, string pPinValue, int numHilos)
        {
            // Clamps the slot count to between 1 and the pool size. With 16 drivers, a request of
            // 0 becomes 1 and a request of 20 becomes 16.
            numHilos = Math.Max(1, Math.Min(numHilos, drivers.Length));

            // Sessions are opened only when integrated mode is on or the signing process is
            // already running. Otherwise no login is attempted and the loop below only closes
            // slots.
            if (GaudiAuthorizationCoordinator.IsIntegratedModeEnabled || IsFirmadorRunning(false))
            {
                for (int i = 0; i < numHilos; i++)
                {
                    try
                    {
                        if (drivers[i] == null)
                        {
                            drivers[i] = GetNewDriver();
                        }

                        drivers[i].Navigate().GoToUrl("https://cic.sugef.fi.cr/cic_externo/");

                        // If the portal's landing text is already present, the session is still
                        // signed in, so the certificate and PIN login is skipped.
                        if (!drivers[i].PageSource.Contains("Centro de Informaci"))
                        {

                            await CicHelper.LoginCIC(drivers[i], pCert.Subject, pPinValue);
                        }

                        // One successful slot is enough to report a login. A slot that throws is
                        // left as it is and does not stop the others.
                        isLoggedIn = true;
                    }
                    catch
                    {
                        // Si un driver falla, seguimos con el siguiente slot.
                    }
                }
            }

            // Cerramos los drivers sobrantes cuando el plan usa menos de 16 hilos.
            for (int i = numHilos; i < 16; i++)
            {
                try
                {
                    if (drivers[i] != null)
                    {
                        drivers[i].Quit();
                        drivers[i] = null;
                    }
                }
                catch
                {
                }
            }

            return isLoggedIn;
        }

        /// <summary>
        /// Mantiene viva la sesion del CIC para el driver indicado.
        /// Ignora los drivers no inicializados (null) y solo recarga la pagina del CIC
        /// cuando pasaron 5 minutos o la pagina de sesion ya no esta cargada.
        /// Si falla, cierra el driver y devuelve false.
        /// </summary>
        public static Boolean ProcessMantenerSesion(int timerId)
        {
            try
            {
                if (drivers[timerId] != null)
                {
                    IWebDriver driver = drivers[timerId];
                    DateTime now = DateTime.UtcNow;

                    // Under 5 minutes since the last reload, with the session page still shown,
                    // the driver is left untouched to avoid needless navigation.
                    if ((now - lastSessionKeepAliveAt[timerId]).TotalMinutes < 5 && IsCicSessionPageLoaded(driver))
                    {
                        return true;
                    }

                    driver.Navigate().GoToUrl("https://cic.sugef.fi.cr/CIC_Externo/");
                    // The timestamp moves only after the navigation succeeds, so a failed reload
                    // is retried on the next tick.
                    lastSessionKeepAliveAt[timerId] = now;
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception)
            {
                // On failure the slot is emptied, so the next CrearInstanciasDriver call creates a
                // fresh driver and logs it in again.
                try
                {
                    try { drivers[timerId].Close(); } catch (Exception) { }
                    drivers[timerId].Quit();
                }
                catch (Exception)
                {

                }
                drivers[timerId] = null;
                return false;
            }
        }
    }
}
