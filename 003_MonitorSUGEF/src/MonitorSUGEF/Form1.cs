/*
 * Drives the bulk-process tab of the main form: signing a user in and out, checking whether a
 * batch name is free, listing batches for a date range as a year/month tree, showing the selected
 * batch's details, state pie chart and elapsed time, and uploading batch chunks with retries. The
 * signed-in user in usuario gates the tab and the queries. cmdEstadoFiltrar_Click loads the
 * batches into _lotes and rebuilds the tree. Each batch node carries its LoteID as a Guid Tag,
 * which RefrescarEstado looks up in _lotes. ClearLoteSelectionDetails resets selectedNode,
 * idLoteSalida, the detail boxes, the chart and the action buttons together.
 */
using HtmlAgilityPack;


using MonitorSUGEF.classes;
using MonitorSUGEF.classes.Models;

using Newtonsoft.Json;

using OpenQA.Selenium;
using OpenQA.Selenium.Chrome;


using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using System.Web;
using System.Windows.Forms;
using System.Linq;
using System.Data;
namespace MonitorSUGEF
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// Sends one chunk and retries without asking up to three attempts in total, waiting a
        /// little longer after each failure. After the third failure it asks the user. Retry starts
        /// a fresh round of three attempts, and Cancel ends the upload by throwing an exception
        /// that keeps the last error as its inner exception. Cancellation is never retried.
        /// </summary>
        private async Task<classes.Models.BulkCicRequestResultDto> UploadChunkWithRetryAsync(
            DataAccess dataAccess,
            Guid loteId,
            classes.Models.BulkCicRequestUploadDto upload,
            CancellationToken cancellationToken)
        {
            var retryCount = 0;

            while (true)
            {
                // Checked before every attempt, including attempts that start after the user
                // chooses Retry, so a cancelled upload stops before anything more is sent.
                cancellationToken.ThrowIfCancellationRequested();
                retryCount++;

                try
                {
                    SetBulkUploadStatus($"Enviando chunk {upload.ChunkNumber} de {upload.TotalChunks} (intento {retryCount}) - {upload.Requests.Count} registros. Lote: {loteId}");
                    // Pumps the message loop so the status text repaints before the upload call is
                    // awaited.
                    Application.DoEvents();
                    return await dataAccess.InsertCICRequestsBulkChunkAsync(loteId, upload, cancellationToken);
                }
                catch (OperationCanceledException)
                {
                    // Rethrown before the general catch can handle it, so a cancellation is not
                    // mistaken for an upload error and retried.
                    throw;
                }
                catch (Exception ex)
                {
                    if (retryCount < 3)
                    {
                        // The wait grows linearly: after attempt 1 fails it waits 1000 ms, after
                        // attempt 2 it waits 2000 ms, and a failed attempt 3 skips this branch and
                        // shows the dialog.
                        var delayMs = 1000 * retryCount;
                        SetBulkUploadStatus($"Error en chunk {upload.ChunkNumber}. Reintentando en {delayMs / 1000} segundos...");
                        Application.DoEvents();
                        // This runs inside the catch block, so a cancellation during the wait
                        // leaves the method as an OperationCanceledException rather than another
                        // retry.
                        await Task.Delay(delayMs, cancellationToken);
                        continue;
                    }

                    var decision = MessageBox.Show(
                        $"No se pudo cargar el chunk {upload.ChunkNumber} de {upload.TotalChunks}.\r\n\r\n{ex.Message}\r\n\r\n¿Desea reintentar el mismo chunk?",
                        "Error al cargar lote",
                        MessageBoxButtons.RetryCancel,
                        MessageBoxIcon.Warning);

                    if (decision == DialogResult.Retry)
                    {
                        // Resetting the counter gives the chunk another three automatic attempts
                        // before the dialog appears again.
                        retryCount = 0;
                        continue;
                    }

                    throw new Exception($"Carga de lote cancelada en chunk {upload.ChunkNumber} de {upload.TotalChunks}.", ex);
                }
            }
        }

        /// <summary>
        /// Blocks switching tabs while nobody is signed in. The default storage path is still
        /// filled in even when the switch is cancelled.
        /// </summary>
        private void tabControlMasivo_Selecting(object sender, TabControlCancelEventArgs e)
        {
            if (usuario == null)
            {
                e.Cancel = true;
                MessageBox.Show("Debe registrar un usuario para poder ingresar a esta sección.");
            }

            if (string.IsNullOrEmpty(txtRuta.Text))
            {
                txtRuta.Text = clientConfiguration.RutaReporteAlmacenamiento;
            }
        }

        /// <summary>
        /// The same button logs in or logs out, depending on whether usuario is set.
        /// </summary>
        private void cmdLogin_Click(object sender, EventArgs e)
        {
            if (usuario == null)
            {
                DataAccess dataAccess = new DataAccess();
                string user = txtUsuario.Text;
                string pass = txtPassword.Text;
                // When either field is empty no query runs, so usuario stays null and the
                // credentials message is shown.
                if (!string.IsNullOrEmpty(user) && !string.IsNullOrEmpty(pass))
                {
                    usuario = dataAccess.GetUsuarioProcesoMasivo(user, pass);
                }

                if (usuario == null)
                {
                    MessageBox.Show("Credenciales Incorrectas - Valide y vuelva a intentarlo.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }

                txtPassword.Text = "";
                txtPassword.Visible = false;
                txtUsuario.Enabled = false;
                lblPassword.Visible = false;
                cmdLogin.Text = "Cerrar Sesión";
                cmbUsuarios.Items.Clear();
                cmbUsuarios.Items.Add("Mis Procesos");
                // Only role 2 gets the second option. GetLotesbyUser treats index 1 as a request
                // without a user filter.
                if (usuario.Rol == 2)
                {
                    cmbUsuarios.Items.Add("Todos los Procesos");
                }

                cmbUsuarios.SelectedIndex = 0;

            }
            else
            {
                //Cerrar Sesion
                usuario = null;
                // With _lotes cleared, any later selection refresh finds nothing and clears the
                // details until the list is filtered again.
                _lotes = null;
                treeLotes.Nodes.Clear();
                ClearLoteSelectionDetails();
                txtLoteNombre.Text = "";
                txtLoteEstadoActual.Text = "";
                txtLoteFechaHora.Text = "";
                txtLoteDuracion.Text = "";

                txtUsuario.Text = "";
                txtUsuario.Enabled = true;
                txtPassword.Text = "";
                txtPassword.Visible = true;
                lblPassword.Visible = true;
                cmdLogin.Text = "Login";
                txtFileName.Text = "";
            }
        }

        private void label3_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Reports whether the typed batch name is already used for this customer and user. An
        /// empty name is rejected before any query runs.
        /// </summary>
        private void btnValidarNombreLote_Click(object sender, EventArgs e)
        {
            if (txtNombreLote.Text != "")
            {

                if (CantidadRegistrosNombreLote(txtNombreLote.Text) > 0)
                {
                    MessageBox.Show("Ya existe un  lote igual para este usuario.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                else
                {
                    MessageBox.Show("El nombre está disponible.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            else
            {
                MessageBox.Show("No se pueve validar, el nombre está vacío.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Any count above zero means the name is taken. It requires a signed-in user, because
        /// usuario.CorreoElectronico is read.
        /// </summary>
        private int CantidadRegistrosNombreLote(string nombreLote)
        {
            DataAccess dataAccess = new DataAccess();
            return dataAccess.ConsultarNombreLote(clientConfiguration.CustomerId, nombreLote, usuario.CorreoElectronico);
        }

        /// <summary>
        /// The list is kept in _lotes so that tree selections can be resolved later. Details are
        /// cleared first because the old nodes disappear when the tree is rebuilt.
        /// </summary>
        private void cmdEstadoFiltrar_Click(object sender, EventArgs e)
        {
            var lotes = GetLotesbyUser();
            _lotes = lotes;
            ClearLoteSelectionDetails();
            CargarTreeView(treeLotes, lotes);
        }

        private List<LotesModel> GetLotesbyUser()
        {
            DataAccess dataAccess = new DataAccess();
            long customerID = long.Parse(clientConfiguration.CustomerId.ToString());

            // If the range is reversed, the two pickers are swapped on screen so that the query
            // range always runs forward.
            if (dateTimePickerTo.Value < dateTimePickerFrom.Value)
            {
                var tmp = dateTimePickerFrom.Value;
                dateTimePickerFrom.Value = dateTimePickerTo.Value;
                dateTimePickerTo.Value = tmp;
            }

            // Widens the range to whole days. For example, picking the 5th to the 7th queries from
            // the 5th at 00:00:00 to the 7th at 23:59:59.
            DateTime fromDate = DateTime.Parse(dateTimePickerFrom.Value.ToString("yyyy/MM/dd") + " 00:00:00");
            DateTime toDate = DateTime.Parse(dateTimePickerTo.Value.ToString("yyyy/MM/dd") + " 23:59:59");
            // After login the user box is disabled and still holds the signed-in name, so that
            // name filters the query.
            string usuarioConsulta = txtUsuario.Text;

            if (cmbUsuarios.SelectedIndex == 1)
            {
                usuarioConsulta = "";
            }
            return dataAccess.GetLotesByUser(customerID, usuarioConsulta, fromDate, toDate);
        }

        /// <summary>
        /// Builds a three-level tree: year, then month, then one node per batch. Year and month
        /// groups are added in ascending order, and batches keep the order in which the list
        /// returned them.
        /// </summary>
        public static void CargarTreeView(TreeView treeLotes, List<LotesModel> lotes)
        {
            treeLotes.Nodes.Clear();


            // 1. Agrupar por Año y Mes
            var lotesAgrupados = lotes
                .GroupBy(lote => new { lote.Fecha.Year, lote.Fecha.Month })
                .OrderBy(grupo => grupo.Key.Year)
                .ThenBy(grupo => grupo.Key.Month);

            foreach (var grupoAñoMes in lotesAgrupados)
            {
                // 2. Nodo Raíz: Año
                string yearKey = grupoAñoMes.Key.Year.ToString();
                // Groups are ordered by year and then month, so a year's later months find the
                // year node created by its first month instead of adding a duplicate.
                var yearNode = treeLotes.Nodes.Cast<TreeNode>().FirstOrDefault(n => n.Text == yearKey);

                if (yearNode == null)
                {
                    yearNode = new TreeNode(yearKey)
                    {
                        ImageIndex = 0
                    };
                    treeLotes.Nodes.Add(yearNode);
                }

                // 3. Nodo Secundario: Mes
                string monthName = new DateTime(grupoAñoMes.Key.Year, grupoAñoMes.Key.Month, 1).ToString("MMMM");
                // Month names come from the current culture's "MMMM" format. Since each group is a
                // distinct year and month, the lookup normally finds nothing and a new node is
                // created.
                var monthNode = yearNode.Nodes.Cast<TreeNode>().FirstOrDefault(n => n.Text == monthName);

                if (monthNode == null)
                {
                    monthNode = new TreeNode(monthName)
                    {
                        ImageIndex = 1
                    };
                    yearNode.Nodes.Add(monthNode);
                }


                // 4. Nodos Hijos: Lotes del grupo
                foreach (var lote in grupoAñoMes)
                {
                    // Se crea el nodo del Lote: "Fecha-NombreLote"
                    TreeNode loteNode = new TreeNode
                    {
                        Text = $"{lote.Fecha.ToString("dd/MM/yyyy")}-{lote.Identificator}",
                        Tag = lote.LoteID, // Guardar el ID para recuperar detalles
                        ImageIndex = 2   // Índice para icono de lote
                    };

                    // Only batch nodes get a Guid Tag. Selecting a year or month node therefore
                    // makes RefrescarEstado clear the details.
                    monthNode.Nodes.Add(loteNode);
                }
            }

            // Opcional: Expandir todos los nodos
            treeLotes.ExpandAll();
        }

        /// <summary>
        /// Remembers the node so the refresh button can reload the same batch later.
        /// </summary>
        private void treeLotes_AfterSelect(object sender, TreeViewEventArgs e)
        {
            selectedNode = e.Node;
            RefrescarEstado();
        }

        private void RefrescarEstado()
        {
            // Year and month nodes carry no Guid Tag and fall into this branch.
            if (selectedNode?.Tag is not Guid selectedLoteID)
            {
                ClearLoteSelectionDetails();
                return;
            }

            if (_lotes == null || _lotes.Count == 0)
            {
                ClearLoteSelectionDetails();
                return;
            }

            var lote = _lotes.FirstOrDefault(lote => lote.LoteID == selectedLoteID);
            // The refresh button is enabled only when the selected ID is still present in the
            // loaded list.
            cmdRefrescar.Enabled = lote != null;
            if (lote != null)
            {
                idLoteSalida = lote.LoteID.ToString();
                // Stays disabled until the detail query returns data, so the output action cannot
                // run for a batch that shows no details.
                cmdProcesarSalida.Enabled = false;

                txtLoteNombre.Text = string.Empty;
                txtLoteEstadoActual.Text = string.Empty;
                txtLoteFechaHora.Text = string.Empty;
                txtLoteDuracion.Text = string.Empty;
                txtLoteCantidad.Text = string.Empty;

                DataAccess dataAccess = new DataAccess();
                // Both queries run again on every selection and refresh, so the numbers shown are
                // current as of that click.
                var details = dataAccess.GetLoteDetail(lote.LoteID);
                var estados = dataAccess.GetLoteEstados(lote.LoteID);

                // The chart is emptied before it is rebuilt, so repeated refreshes do not pile up
                // series, legends or areas.
                chartEstadoProcesamiento.Series.Clear();
                chartEstadoProcesamiento.ChartAreas.Clear();
                chartEstadoProcesamiento.Legends.Clear();

                if (estados != null)
                {
                    var legend = new System.Windows.Forms.DataVisualization.Charting.Legend("Estados");

                    System.Windows.Forms.DataVisualization.Charting.Series series = new System.Windows.Forms.DataVisualization.Charting.Series("Estados")
                    {
                        ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie,
                        IsValueShownAsLabel = true
                    };

                    chartEstadoProcesamiento.Legends.Add(legend);

                    foreach (LoteEstado item in estados)
                    {
                        string tipo_estado = "";
                        // Only codes 1, 4 and 5 have names, and every other code is labelled
                        // Error. Several unknown codes therefore appear as separate slices that
                        // share the Error label.
                        switch (item.Estado.ToString())
                        {
                            case "1":
                                tipo_estado = "Creado";
                                break;
                            case "4":
                                tipo_estado = "En Proceso";
                                break;
                            case "5":
                                tipo_estado = "Finalizado";
                                break;
                            default:
                                tipo_estado = "Error";
                                break;
                        }
                        series.Points.AddXY(tipo_estado, item.Cantidad);
                    }
                    chartEstadoProcesamiento.Series.Add(series);

                    var chartArea = new System.Windows.Forms.DataVisualization.Charting.ChartArea("Area");
                    chartEstadoProcesamiento.ChartAreas.Add(chartArea);

                    chartEstadoProcesamiento.Show();
                    chartEstadoProcesamiento.Invalidate();
                }

                if (details != null)
                {
                    // When the detail count is zero or negative, the per-state counts are summed
                    // instead. For example, states with 10 and 5 records show 15.
                    int cantidadTotal = details.Cantidad;
                    if (cantidadTotal <= 0 && estados != null)
                    {
                        cantidadTotal = estados.Sum(item => item.Cantidad);
                    }

                    txtLoteNombre.Text = details.Identificador;
                    txtLoteEstadoActual.Text = details.Estado;
                    txtLoteFechaHora.Text = details.Fecha;
                    txtLoteDuracion.Text = GetLoteDuracionHumana(lote, details);
                    txtLoteCantidad.Text = cantidadTotal.ToString();
                    // If the detail query returned null, the boxes stay blank and this button
                    // stays disabled.
                    cmdProcesarSalida.Enabled = true;
                }
            }
            else
            {
                ClearLoteSelectionDetails();
            }
        }

        /// <summary>
        /// Resets selectedNode as well, so the refresh button has nothing to reload until another
        /// node is selected.
        /// </summary>
        private void ClearLoteSelectionDetails()
        {
            selectedNode = null;
            idLoteSalida = string.Empty;
            cmdRefrescar.Enabled = false;
            cmdProcesarSalida.Enabled = false;

            txtLoteNombre.Text = string.Empty;
            txtLoteEstadoActual.Text = string.Empty;
            txtLoteFechaHora.Text = string.Empty;
            txtLoteDuracion.Text = string.Empty;
            txtLoteCantidad.Text = string.Empty;

            chartEstadoProcesamiento.Series.Clear();
            chartEstadoProcesamiento.ChartAreas.Clear();
            chartEstadoProcesamiento.Legends.Clear();
            chartEstadoProcesamiento.Invalidate();
        }

        /// <summary>
        /// Measures the time from the batch date to its last action. If the batch has no date, the
        /// detail's date string is parsed instead. If neither gives a start, the stored duration
        /// text is returned as it is. A missing end, or an end before the start, yields a zero
        /// duration.
        /// </summary>
        private string GetLoteDuracionHumana(LotesModel lote, LoteDetail detail)
        {
            var inicio = lote?.Fecha ?? DateTime.MinValue;
            var fin = lote?.UltimaAccion ?? DateTime.MinValue;

            if (inicio == DateTime.MinValue && DateTime.TryParse(detail?.Fecha, out var detailFecha))
            {
                inicio = detailFecha;
            }

            if (inicio == DateTime.MinValue)
            {
                return detail?.Duracion ?? string.Empty;
            }

            if (fin == DateTime.MinValue || fin < inicio)
            {
                fin = inicio;
            }

            return FormatearTiempoHumano(fin - inicio);
        }

        /// <summary>
        /// Builds the Spanish text one unit at a time. 3725 seconds gives hours 1, minutes 2 and
        /// seconds 5, which becomes "1 hora, 2 minutos, 5 segundos". TotalHours folds whole days
        /// into hours, so 26 hours reads "26 horas". Minutes appear whenever there are hours, even
        /// at zero. Seconds always appear, with any fraction dropped.
        /// </summary>
        private string FormatearTiempoHumano(TimeSpan duracion)
        {
            if (duracion < TimeSpan.Zero)
            {
                duracion = TimeSpan.Zero;
            }

            int totalHours = (int)duracion.TotalHours;
            int totalMinutes = duracion.Minutes;
            int totalSeconds = duracion.Seconds;

            var partes = new List<string>();

            if (totalHours > 0)
            {
                partes.Add(totalHours == 1 ? "1 hora" : $"{totalHours} horas");
            }

            if (totalMinutes > 0 || totalHours > 0)
            {
                partes.Add(totalMinutes == 1 ? "1 minuto" : $"{totalMinutes} minutos");
            }

            partes.Add(totalSeconds == 1 ? "1 segundo" : $"{totalSeconds} segundos");

            return string.Join(", ", partes);
        }

        private void textBox1_TextChanged(object sender, EventArgs e)
        {

        }

        private void txtLoteFechaHora_TextChanged(object sender, EventArgs e)
        {
        }
    }
}
