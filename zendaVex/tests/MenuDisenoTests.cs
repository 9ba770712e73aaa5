using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Xunit;

namespace zendaVex.Tests
{
    /// <summary>
    /// The Diseño menu's two items as the hosts run them (ReglasDiseño); the click and the hosts that pass their
    /// delegate, context and screen class are WPF and do not run here.
    /// </summary>
    public class MenuDisenoTests
    {
        [Fact]
        public void GuardarDaLosDiseñosActualesComoLosLeeLaCargaYEliminarNinguno()
        {
            var actual = new DiseñoRejillas();
            actual.Rejillas.Add(new DiseñoRejilla { Rejilla = "gcBancos", Diseño = new byte[] { 1, 2, 3 } });
            actual.Rejillas.Add(new DiseñoRejilla { Rejilla = "tsRejilla-2", Diseño = new byte[] { 4 } });
            var llamadas = new List<Tuple<OperacionDiseñoEnum, byte[]>>();
            Func<OperacionDiseñoEnum, byte[], byte[]> delegado = (o, d) => { llamadas.Add(Tuple.Create(o, d)); return null; };

            ReglasDiseño.Ejecuta("GuardarDiseño", () => actual, delegado);
            ReglasDiseño.Ejecuta("EliminarDiseño", () => throw new InvalidOperationException("Eliminar no lee las rejillas"), delegado);

            Assert.Equal(new[] { OperacionDiseñoEnum.Guardar, OperacionDiseñoEnum.Eliminar }, llamadas.Select(x => x.Item1).ToArray());
            // what the delegate keeps comes back through Obtener and is read as tsUserControl and Arbol.CargaDiseños read it
            var leido = (DiseñoRejillas)norbeno.Utilidades.deserializar(Encoding.Unicode.GetString(llamadas[0].Item2), typeof(DiseñoRejillas));
            Assert.Equal(new[] { "gcBancos", "tsRejilla-2" }, leido.Rejillas.Select(r => r.Rejilla));
            Assert.Equal(new byte[] { 1, 2, 3 }, leido.Rejillas[0].Diseño);
            Assert.Equal(new byte[] { 4 }, leido.Rejillas[1].Diseño);
            Assert.Null(llamadas[1].Item2);
        }
    }
}
