using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using MonitorSUGEF;
using Xunit;

namespace Security.Tests.MonitorSUGEF
{
    /// <summary>The batch ("masivo") tab of Form1, clicked as a user does, against the backend stand-in.</summary>
    public class BatchTabTests
    {
        [Fact]
        public void LoginGivesRoleTwoEveryUsersBatchesAndLogoutClosesTheSession()
        {
            using (var standIns = new SugefStandIns())
            {
                var domain = standIns.Run(LoginAndLogout);

                Assert.Equal("Cerrar Sesión|Mis Procesos,Todos los Procesos|False", domain.GetData("signedIn"));
                Assert.Equal("Login|True|", domain.GetData("signedOut"));
            }
        }

        [Fact]
        public void BatchNameIsTakenOnceTheUserHasABatchOfThatName()
        {
            using (var standIns = new SugefStandIns())
            {
                NewBatch(standIns, "LOTE-ENERO", 1);

                var domain = standIns.Run(CountBatchNames);

                Assert.Equal("1|0", domain.GetData("counts"));
            }
        }

        [Fact]
        public void UploadSendsTheFileInChunksUnderOneNewBatch()
        {
            using (var standIns = new SugefStandIns())
            {
                string file = Path.Combine(standIns.Folder, "lote.csv");
                File.WriteAllLines(file, new[] { "TipoIdentificacion,Identificacion,JobType", "1,0101110111,3", "1,0202220222,3", "2,3101123456,4" });

                var domain = standIns.Run(Upload, ("file", file));

                Assert.StartsWith("Lote LOTE-CSV cargado: 3 solicitudes.", (string)domain.GetData("status"));
                var batch = standIns.Api(HttpMethod.Get, $"/api/masivo/lotes?customerId={SugefStandIns.CustomerId}&usuario=ana&desde=2000-01-01T00:00:00&hasta=2100-01-01T00:00:00").Single();
                Assert.Equal("LOTE-CSV", (string)batch["Identificator"]);
                Assert.Equal(3, (int)standIns.Api(HttpMethod.Get, $"/api/masivo/lotes/{batch["LoteID"]}")["Cantidad"]);
            }
        }

        [Fact]
        public void FilterListsBatchesByYearAndMonthAndSelectingOneShowsItsDetailAndStateChart()
        {
            using (var standIns = new SugefStandIns())
            {
                NewBatch(standIns, "LOTE-FEBRERO", 3);
                var first = standIns.Api(HttpMethod.Post, $"/api/request/next?customerId={SugefStandIns.CustomerId}");
                standIns.Api(HttpMethod.Put, "/api/request/cic/" + first["RequestID"], new { Status = 5 });

                var domain = standIns.Run(FilterAndSelect);

                Assert.Equal($"{DateTime.Now.Year}>{DateTime.Now:MMMM}>{DateTime.Now:dd/MM/yyyy}-LOTE-FEBRERO", domain.GetData("tree"));
                Assert.Equal("LOTE-FEBRERO|En Proceso|3", domain.GetData("detail"));
                Assert.Equal("Creado=2,Finalizado=1", domain.GetData("chart"));
                Assert.True((int)domain.GetData("paintedPixels") > 1000);
            }
        }

        private static string NewBatch(SugefStandIns standIns, string name, int requests)
        {
            string batchId = Guid.NewGuid().ToString();
            standIns.Api(HttpMethod.Post, $"/api/masivo/lotes/{batchId}/chunks", new
            {
                NombreLote = name, Usuario = "ana", CorreoElectronico = "ana@example.com", CustomerId = SugefStandIns.CustomerId, ChunkNumber = 1, TotalChunks = 1,
                Requests = Enumerable.Range(0, requests).Select(i => new { IdentificationType = 1, Identification = "010111011" + i, JobType = 3 })
            });
            return batchId;
        }

        private static void LoginAndLogout()
        {
            using (var form = SignedIn())
            {
                var domain = AppDomain.CurrentDomain;
                domain.SetData("signedIn", $"{Get<Button>(form, "cmdLogin").Text}|{string.Join(",", Get<ComboBox>(form, "cmbUsuarios").Items.Cast<string>())}|{Get<TextBox>(form, "txtUsuario").Enabled}");
                Click(form, "cmdLogin_Click");
                domain.SetData("signedOut", $"{Get<Button>(form, "cmdLogin").Text}|{Get<TextBox>(form, "txtUsuario").Enabled}|{Get<TextBox>(form, "txtUsuario").Text}");
            }
        }

        private static void CountBatchNames()
        {
            using (var form = SignedIn())
            {
                var count = typeof(Form1).GetMethod("CantidadRegistrosNombreLote", BindingFlags.NonPublic | BindingFlags.Instance);
                AppDomain.CurrentDomain.SetData("counts", $"{count.Invoke(form, new object[] { "LOTE-ENERO" })}|{count.Invoke(form, new object[] { "LOTE-MARZO" })}");
            }
        }

        private static void Upload()
        {
            using (var form = SignedIn())
            {
                Get<TextBox>(form, "txtNombreLote").Text = "LOTE-CSV";
                Get<TextBox>(form, "txtFileName").Text = (string)AppDomain.CurrentDomain.GetData("file");
                Click(form, "cmdCargarLote_Click");
                var status = Get<Label>(form, "lblEstadoCarga");
                for (var until = DateTime.Now.AddSeconds(30); !status.Text.StartsWith("Lote ") && DateTime.Now < until;)
                {
                    Application.DoEvents();
                    Thread.Sleep(20);
                }

                AppDomain.CurrentDomain.SetData("status", status.Text);
            }
        }

        private static void FilterAndSelect()
        {
            using (var form = SignedIn())
            {
                var domain = AppDomain.CurrentDomain;
                Click(form, "cmdEstadoFiltrar_Click");
                var year = Get<TreeView>(form, "treeLotes").Nodes.Cast<TreeNode>().Single();
                var batch = year.Nodes[0].Nodes[0];
                domain.SetData("tree", $"{year.Text}>{year.Nodes[0].Text}>{batch.Text}");
                typeof(Form1).GetMethod("treeLotes_AfterSelect", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, new TreeViewEventArgs(batch) });
                domain.SetData("detail", $"{Get<TextBox>(form, "txtLoteNombre").Text}|{Get<TextBox>(form, "txtLoteEstadoActual").Text}|{Get<TextBox>(form, "txtLoteCantidad").Text}");
                var chart = Get<Chart>(form, "chartEstadoProcesamiento");
                domain.SetData("chart", string.Join(",", chart.Series[0].Points.Select(p => $"{p.AxisLabel}={p.YValues[0]}")));
                using (var bitmap = new Bitmap(chart.Width, chart.Height))
                {
                    chart.DrawToBitmap(bitmap, new Rectangle(0, 0, chart.Width, chart.Height));
                    int painted = 0;
                    for (int x = 0; x < bitmap.Width; x++)
                    {
                        for (int y = 0; y < bitmap.Height; y++)
                        {
                            var pixel = bitmap.GetPixel(x, y);
                            painted += pixel.R != pixel.G || pixel.G != pixel.B ? 1 : 0;
                        }
                    }

                    domain.SetData("paintedPixels", painted);
                }
            }
        }

        private static Form1 SignedIn()
        {
            var form = new Form1();
            Get<TextBox>(form, "txtUsuario").Text = "ana";
            Get<TextBox>(form, "txtPassword").Text = "clave";
            Click(form, "cmdLogin_Click");
            return form;
        }

        private static T Get<T>(Form1 form, string name)
        {
            return (T)typeof(Form1).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        private static void Click(Form1 form, string handler)
        {
            typeof(Form1).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, EventArgs.Empty });
        }
    }
}
