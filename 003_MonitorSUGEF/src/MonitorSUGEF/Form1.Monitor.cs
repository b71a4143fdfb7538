using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using MonitorSUGEF.classes;
using MonitorSUGEF.classes.Models;
using MonitorSUGEF.classes.Services;
using MonitorSUGEF.classes.Services.Gaudi;

namespace MonitorSUGEF
{
    /// <summary>
    /// The monitor tab: the signer's certificate and PIN, the workers (one browser each) that take
    /// the backend's requests, the SUGEF throttle and the trace. And the batch tab's upload.
    /// </summary>
    public partial class Form1 : Form
    {
        private readonly ConfigurationClient clientConfiguration;
        private user usuario;
        private List<LotesModel> _lotes;
        private TreeNode selectedNode;
        private string idLoteSalida = string.Empty;
        private CancellationTokenSource cancelacion;

        public Form1()
        {
            InitializeComponent();
            clientConfiguration = ConfigurationClient.Instance;
            Utils.SetMonitorTraceWriter(AppendTrace);
            Utils.SetProcessingTraceWriter(AppendTrace);

            var store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            store.Open(OpenFlags.ReadOnly);
            cmbCertificados.DisplayMember = "Subject";
            cmbCertificados.Items.AddRange(store.Certificates.Cast<X509Certificate2>().ToArray());
            store.Close();
            if (cmbCertificados.Items.Count > 0)
            {
                cmbCertificados.SelectedIndex = 0;
            }

            chkGaudiIntegrado.Checked = GaudiAuthorizationCoordinator.IsIntegratedModeEnabled;
            nudDelayRemoto.Value = Utils.GetSugefRemoteMinIntervalMs();
            timerEstado.Start();
        }

        private void AppendTrace(string texto)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new Action<string>(AppendTrace), texto);
                return;
            }

            txtMonitor.AppendText($"{DateTime.Now:HH:mm:ss} {texto}{Environment.NewLine}");
        }

        private void SetBulkUploadStatus(string texto)
        {
            lblEstadoCarga.Text = texto;
            lblEstadoCarga.Refresh();
        }

        private async void cmdIniciar_Click(object sender, EventArgs e)
        {
            if (!(cmbCertificados.SelectedItem is X509Certificate2 certificado) || string.IsNullOrEmpty(txtPin.Text))
            {
                MessageBox.Show("Seleccione el certificado e indique el PIN.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            cmdIniciar.Enabled = false;
            string pin = txtPin.Text;
            int hilos = (int)nudHilos.Value;
            string serialNumber = Utils.GetSerialNumberFromCert(certificado);
            Utils.TraceMonitorInfo($"Iniciando {hilos} hilo(s) con el certificado {serialNumber}.");
            if (!await Task.Run(() => Utils.CrearInstanciasDriver(certificado, pin, hilos)))
            {
                Utils.TraceMonitorInfo("No se pudo iniciar sesión en el CIC.");
                cmdIniciar.Enabled = true;
                return;
            }

            cancelacion = new CancellationTokenSource();
            for (int i = 0; i < hilos; i++)
            {
                int timerId = i;
                _ = Task.Run(() => TrabajarAsync(timerId, certificado, pin, serialNumber, cancelacion.Token));
            }

            cmdDetener.Enabled = true;
        }

        private void cmdDetener_Click(object sender, EventArgs e)
        {
            cancelacion?.Cancel();
            cmdDetener.Enabled = false;
            cmdIniciar.Enabled = true;
            Utils.TraceMonitorInfo("Los hilos se detienen al terminar su solicitud en curso.");
        }

        /// <summary>
        /// One worker: waits while SUGEF asks to wait, takes the next request from the backend and
        /// processes it in its browser; with nothing to do it keeps its CIC session alive.
        /// </summary>
        private async Task TrabajarAsync(int timerId, X509Certificate2 certificado, string pin, string serialNumber, CancellationToken token)
        {
            var dataAccess = new DataAccess();
            var intervalo = TimeSpan.FromSeconds(int.Parse(ConfigurationClient.Setting("IntervaloConsultaSegundos", "10")));
            while (!token.IsCancellationRequested)
            {
                try
                {
                    TimeSpan espera = Utils.GetSugefThrottleDelayBeforeTakingWork();
                    if (espera > TimeSpan.Zero)
                    {
                        ThreadActivityDiagnostics.SetState(timerId, "Esperando SUGEF", "", Utils.FormatSugefWait(espera));
                        await Task.Delay(espera < intervalo ? espera : intervalo, token);
                        continue;
                    }

                    var solicitud = dataAccess.TomarSolicitud(clientConfiguration.CustomerId);
                    if (solicitud == null)
                    {
                        ThreadActivityDiagnostics.SetState(timerId, "Libre", "", "");
                        Utils.ProcessMantenerSesion(timerId);
                        await Task.Delay(intervalo, token);
                        continue;
                    }

                    ThreadActivityDiagnostics.SetState(timerId, "Procesando", solicitud.RequestID, solicitud.Tipo);
                    string resultado = solicitud.Tipo == "CICOC"
                        ? (await Utils.ProcessFinalizarCICOC(solicitud.RequestID, pin, serialNumber, timerId)).Resultado
                        : (await Utils.ProcessFinalizarCIC_NEW(solicitud.RequestID, certificado, pin, serialNumber, timerId)).Resultado;
                    Utils.TraceMonitorInfo($"Hilo {timerId}: request {solicitud.RequestID}: {resultado}");
                }
                catch (OperationCanceledException)
                {
                    break;
                }
                catch (Exception ex)
                {
                    Utils.TraceMonitorInfo($"Hilo {timerId}: {ex.Message}");
                    await Task.Delay(intervalo);
                }
            }

            ThreadActivityDiagnostics.SetState(timerId, "Detenido", "", "");
        }

        private void chkGaudiIntegrado_CheckedChanged(object sender, EventArgs e)
        {
            GaudiAuthorizationCoordinator.IsIntegratedModeEnabled = chkGaudiIntegrado.Checked;
            if (chkGaudiIntegrado.Checked)
            {
                Utils.StopFirmadorBccr();
            }
            else
            {
                Utils.EnsureFirmadorRunning();
            }
        }

        private void chkControlEsperaSugef_CheckedChanged(object sender, EventArgs e)
        {
            Utils.SetSugefThrottleEnabled(chkControlEsperaSugef.Checked);
        }

        private void nudDelayRemoto_ValueChanged(object sender, EventArgs e)
        {
            Utils.SetSugefRemoteMinIntervalMs((int)nudDelayRemoto.Value);
        }

        private void timerEstado_Tick(object sender, EventArgs e)
        {
            TimeSpan espera = Utils.GetSugefThrottleDelayBeforeTakingWork();
            lblThrottle.Text = $"Envíos última hora: {Utils.GetSugefSubmitsLastHourCount()}" + (espera > TimeSpan.Zero ? $" | espera {Utils.FormatSugefWait(espera)}" : "");
            var estados = ThreadActivityDiagnostics.GetStates().Select(x => $"Hilo {x.Key}: {x.Value}").ToArray();
            if (!estados.SequenceEqual(lstHilos.Items.Cast<string>()))
            {
                lstHilos.Items.Clear();
                lstHilos.Items.AddRange(estados);
            }
        }

        private void Form1_FormClosing(object sender, FormClosingEventArgs e)
        {
            cancelacion?.Cancel();
            foreach (var driver in Utils.drivers.Where(d => d != null))
            {
                try { driver.Quit(); } catch { }
            }
        }

        private void btnBuscarArchivo_Click(object sender, EventArgs e)
        {
            using (var dialog = new OpenFileDialog { Filter = "CSV (*.csv;*.txt)|*.csv;*.txt" })
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    txtFileName.Text = dialog.FileName;
                }
            }
        }

        /// <summary>
        /// Uploads a batch: one request per line of the file (person type, identification, job
        /// type), sent in chunks under a new batch id with the batch name.
        /// </summary>
        private async void cmdCargarLote_Click(object sender, EventArgs e)
        {
            if (string.IsNullOrWhiteSpace(txtNombreLote.Text) || !File.Exists(txtFileName.Text))
            {
                MessageBox.Show("Indique el nombre del lote y el archivo de solicitudes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            if (CantidadRegistrosNombreLote(txtNombreLote.Text) > 0)
            {
                MessageBox.Show("Ya existe un  lote igual para este usuario.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            var solicitudes = File.ReadAllLines(txtFileName.Text)
                .Select(linea => linea.Split(',', ';'))
                .Where(campos => campos.Length >= 3 && int.TryParse(campos[0], out _))
                .Select(campos => new BulkCicRequestItemDto { IdentificationType = int.Parse(campos[0]), Identification = campos[1].Trim(), JobType = int.Parse(campos[2]) })
                .ToList();
            int tamano = int.Parse(ConfigurationClient.Setting("TamanoChunkLote", "500"));
            int totalChunks = (solicitudes.Count + tamano - 1) / tamano;
            var loteId = Guid.NewGuid();
            var dataAccess = new DataAccess();
            int insertados = 0;
            cmdCargarLote.Enabled = false;
            try
            {
                for (int i = 0; i < totalChunks; i++)
                {
                    var upload = new BulkCicRequestUploadDto
                    {
                        NombreLote = txtNombreLote.Text,
                        Usuario = txtUsuario.Text,
                        CorreoElectronico = usuario.CorreoElectronico,
                        CustomerId = clientConfiguration.CustomerId,
                        ChunkNumber = i + 1,
                        TotalChunks = totalChunks,
                        Requests = solicitudes.Skip(i * tamano).Take(tamano).ToList()
                    };
                    insertados += (await UploadChunkWithRetryAsync(dataAccess, loteId, upload, CancellationToken.None)).Insertados;
                }

                SetBulkUploadStatus($"Lote {txtNombreLote.Text} cargado: {insertados} solicitudes. Lote: {loteId}");
            }
            catch (Exception ex)
            {
                SetBulkUploadStatus(ex.Message);
            }
            finally
            {
                cmdCargarLote.Enabled = true;
            }
        }

        private void cmdRefrescar_Click(object sender, EventArgs e)
        {
            RefrescarEstado();
        }
    }
}
