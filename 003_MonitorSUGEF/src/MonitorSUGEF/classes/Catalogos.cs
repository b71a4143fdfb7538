using System.Collections.Generic;

namespace MonitorSUGEF.classes
{
    /// <summary>Names of the codes the portals use for person types, currencies and credit types.</summary>
    public static class Catalogos
    {
        private static readonly Dictionary<int, string> tiposIdentificacion = new Dictionary<int, string>
        {
            { 1, "Persona Física Nacional" }, { 2, "Persona Jurídica Nacional" }, { 3, "Persona Física Extranjera" }, { 4, "Persona Física con Actividad Económica" }
        };

        private static readonly Dictionary<int, string> monedas = new Dictionary<int, string>
        {
            { 1, "Colones" }, { 2, "Dólares" }, { 3, "Euros" }
        };

        private static readonly Dictionary<int, string> tiposCredito = new Dictionary<int, string>
        {
            { 1, "Consumo" }, { 2, "Vivienda" }, { 3, "Vehículo" }, { 4, "Tarjeta de Crédito" }, { 5, "Comercial" }
        };

        public static string TipoIdentificacion(int codigo) => Nombre(tiposIdentificacion, codigo);
        public static string Moneda(int codigo) => Nombre(monedas, codigo);
        public static string TipoCredito(int codigo) => Nombre(tiposCredito, codigo);

        private static string Nombre(Dictionary<int, string> catalogo, int codigo)
        {
            return catalogo.TryGetValue(codigo, out var nombre) ? nombre : codigo.ToString();
        }
    }
}
