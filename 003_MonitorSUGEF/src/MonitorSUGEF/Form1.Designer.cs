namespace MonitorSUGEF
{
    partial class Form1
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.tabControlPrincipal = new System.Windows.Forms.TabControl();
            this.tabMonitor = new System.Windows.Forms.TabPage();
            this.tabMasivo = new System.Windows.Forms.TabPage();
            this.lblCertificado = new System.Windows.Forms.Label();
            this.cmbCertificados = new System.Windows.Forms.ComboBox();
            this.lblPin = new System.Windows.Forms.Label();
            this.txtPin = new System.Windows.Forms.TextBox();
            this.lblHilos = new System.Windows.Forms.Label();
            this.nudHilos = new System.Windows.Forms.NumericUpDown();
            this.chkGaudiIntegrado = new System.Windows.Forms.CheckBox();
            this.cmdIniciar = new System.Windows.Forms.Button();
            this.cmdDetener = new System.Windows.Forms.Button();
            this.chkControlEsperaSugef = new System.Windows.Forms.CheckBox();
            this.lblDelayRemoto = new System.Windows.Forms.Label();
            this.nudDelayRemoto = new System.Windows.Forms.NumericUpDown();
            this.lblThrottle = new System.Windows.Forms.Label();
            this.lstHilos = new System.Windows.Forms.ListBox();
            this.txtMonitor = new System.Windows.Forms.TextBox();
            this.tabControlMasivo = new System.Windows.Forms.TabControl();
            this.tabSesion = new System.Windows.Forms.TabPage();
            this.tabCarga = new System.Windows.Forms.TabPage();
            this.tabEstado = new System.Windows.Forms.TabPage();
            this.lblUsuario = new System.Windows.Forms.Label();
            this.txtUsuario = new System.Windows.Forms.TextBox();
            this.lblPassword = new System.Windows.Forms.Label();
            this.txtPassword = new System.Windows.Forms.TextBox();
            this.cmdLogin = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.txtNombreLote = new System.Windows.Forms.TextBox();
            this.btnValidarNombreLote = new System.Windows.Forms.Button();
            this.lblArchivo = new System.Windows.Forms.Label();
            this.txtFileName = new System.Windows.Forms.TextBox();
            this.btnBuscarArchivo = new System.Windows.Forms.Button();
            this.cmdCargarLote = new System.Windows.Forms.Button();
            this.lblEstadoCarga = new System.Windows.Forms.Label();
            this.lblDesde = new System.Windows.Forms.Label();
            this.dateTimePickerFrom = new System.Windows.Forms.DateTimePicker();
            this.lblHasta = new System.Windows.Forms.Label();
            this.dateTimePickerTo = new System.Windows.Forms.DateTimePicker();
            this.cmbUsuarios = new System.Windows.Forms.ComboBox();
            this.cmdEstadoFiltrar = new System.Windows.Forms.Button();
            this.treeLotes = new System.Windows.Forms.TreeView();
            this.lblLoteNombre = new System.Windows.Forms.Label();
            this.txtLoteNombre = new System.Windows.Forms.TextBox();
            this.lblLoteEstadoActual = new System.Windows.Forms.Label();
            this.txtLoteEstadoActual = new System.Windows.Forms.TextBox();
            this.lblLoteFechaHora = new System.Windows.Forms.Label();
            this.txtLoteFechaHora = new System.Windows.Forms.TextBox();
            this.lblLoteDuracion = new System.Windows.Forms.Label();
            this.txtLoteDuracion = new System.Windows.Forms.TextBox();
            this.lblLoteCantidad = new System.Windows.Forms.Label();
            this.txtLoteCantidad = new System.Windows.Forms.TextBox();
            this.lblRuta = new System.Windows.Forms.Label();
            this.txtRuta = new System.Windows.Forms.TextBox();
            this.cmdRefrescar = new System.Windows.Forms.Button();
            this.cmdProcesarSalida = new System.Windows.Forms.Button();
            this.chartEstadoProcesamiento = new System.Windows.Forms.DataVisualization.Charting.Chart();
            this.timerEstado = new System.Windows.Forms.Timer(this.components);
            this.SuspendLayout();
            // tabControlPrincipal
            this.tabControlPrincipal.Name = "tabControlPrincipal";
            this.tabControlPrincipal.Location = new System.Drawing.Point(0, 0);
            this.tabControlPrincipal.Size = new System.Drawing.Size(1000, 680);
            this.tabControlPrincipal.Dock = System.Windows.Forms.DockStyle.Fill;
            this.Controls.Add(this.tabControlPrincipal);
            // tabMonitor
            this.tabMonitor.Name = "tabMonitor";
            this.tabMonitor.Text = "Monitor";
            this.tabControlPrincipal.Controls.Add(this.tabMonitor);
            // tabMasivo
            this.tabMasivo.Name = "tabMasivo";
            this.tabMasivo.Text = "Proceso Masivo";
            this.tabControlPrincipal.Controls.Add(this.tabMasivo);
            // lblCertificado
            this.lblCertificado.Name = "lblCertificado";
            this.lblCertificado.Location = new System.Drawing.Point(10, 15);
            this.lblCertificado.Size = new System.Drawing.Size(95, 20);
            this.lblCertificado.Text = "Certificado:";
            this.tabMonitor.Controls.Add(this.lblCertificado);
            // cmbCertificados
            this.cmbCertificados.Name = "cmbCertificados";
            this.cmbCertificados.Location = new System.Drawing.Point(110, 12);
            this.cmbCertificados.Size = new System.Drawing.Size(420, 24);
            this.cmbCertificados.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tabMonitor.Controls.Add(this.cmbCertificados);
            // lblPin
            this.lblPin.Name = "lblPin";
            this.lblPin.Location = new System.Drawing.Point(545, 15);
            this.lblPin.Size = new System.Drawing.Size(40, 20);
            this.lblPin.Text = "PIN:";
            this.tabMonitor.Controls.Add(this.lblPin);
            // txtPin
            this.txtPin.Name = "txtPin";
            this.txtPin.Location = new System.Drawing.Point(585, 12);
            this.txtPin.Size = new System.Drawing.Size(100, 24);
            this.txtPin.PasswordChar = '*';
            this.tabMonitor.Controls.Add(this.txtPin);
            // lblHilos
            this.lblHilos.Name = "lblHilos";
            this.lblHilos.Location = new System.Drawing.Point(700, 15);
            this.lblHilos.Size = new System.Drawing.Size(45, 20);
            this.lblHilos.Text = "Hilos:";
            this.tabMonitor.Controls.Add(this.lblHilos);
            // nudHilos
            this.nudHilos.Name = "nudHilos";
            this.nudHilos.Location = new System.Drawing.Point(745, 12);
            this.nudHilos.Size = new System.Drawing.Size(50, 24);
            this.nudHilos.Minimum = 1;
            this.nudHilos.Maximum = 16;
            this.nudHilos.Value = 1;
            this.tabMonitor.Controls.Add(this.nudHilos);
            // chkGaudiIntegrado
            this.chkGaudiIntegrado.Name = "chkGaudiIntegrado";
            this.chkGaudiIntegrado.Location = new System.Drawing.Point(810, 12);
            this.chkGaudiIntegrado.Size = new System.Drawing.Size(160, 24);
            this.chkGaudiIntegrado.Text = "GAUDI integrado";
            this.tabMonitor.Controls.Add(this.chkGaudiIntegrado);
            // cmdIniciar
            this.cmdIniciar.Name = "cmdIniciar";
            this.cmdIniciar.Location = new System.Drawing.Point(10, 45);
            this.cmdIniciar.Size = new System.Drawing.Size(100, 28);
            this.cmdIniciar.Text = "Iniciar";
            this.tabMonitor.Controls.Add(this.cmdIniciar);
            // cmdDetener
            this.cmdDetener.Name = "cmdDetener";
            this.cmdDetener.Location = new System.Drawing.Point(115, 45);
            this.cmdDetener.Size = new System.Drawing.Size(100, 28);
            this.cmdDetener.Text = "Detener";
            this.cmdDetener.Enabled = false;
            this.tabMonitor.Controls.Add(this.cmdDetener);
            // chkControlEsperaSugef
            this.chkControlEsperaSugef.Name = "chkControlEsperaSugef";
            this.chkControlEsperaSugef.Location = new System.Drawing.Point(235, 47);
            this.chkControlEsperaSugef.Size = new System.Drawing.Size(200, 24);
            this.chkControlEsperaSugef.Text = "Control de espera SUGEF";
            this.chkControlEsperaSugef.Checked = true;
            this.tabMonitor.Controls.Add(this.chkControlEsperaSugef);
            // lblDelayRemoto
            this.lblDelayRemoto.Name = "lblDelayRemoto";
            this.lblDelayRemoto.Location = new System.Drawing.Point(440, 50);
            this.lblDelayRemoto.Size = new System.Drawing.Size(140, 20);
            this.lblDelayRemoto.Text = "Intervalo remoto (ms):";
            this.tabMonitor.Controls.Add(this.lblDelayRemoto);
            // nudDelayRemoto
            this.nudDelayRemoto.Name = "nudDelayRemoto";
            this.nudDelayRemoto.Location = new System.Drawing.Point(585, 47);
            this.nudDelayRemoto.Size = new System.Drawing.Size(90, 24);
            this.nudDelayRemoto.Maximum = 3600000;
            this.nudDelayRemoto.Increment = 500;
            this.tabMonitor.Controls.Add(this.nudDelayRemoto);
            // lblThrottle
            this.lblThrottle.Name = "lblThrottle";
            this.lblThrottle.Location = new System.Drawing.Point(690, 50);
            this.lblThrottle.Size = new System.Drawing.Size(290, 20);
            this.lblThrottle.Text = "";
            this.tabMonitor.Controls.Add(this.lblThrottle);
            // lstHilos
            this.lstHilos.Name = "lstHilos";
            this.lstHilos.Location = new System.Drawing.Point(10, 85);
            this.lstHilos.Size = new System.Drawing.Size(300, 540);
            this.tabMonitor.Controls.Add(this.lstHilos);
            // txtMonitor
            this.txtMonitor.Name = "txtMonitor";
            this.txtMonitor.Location = new System.Drawing.Point(320, 85);
            this.txtMonitor.Size = new System.Drawing.Size(660, 540);
            this.txtMonitor.Multiline = true;
            this.txtMonitor.ReadOnly = true;
            this.txtMonitor.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.tabMonitor.Controls.Add(this.txtMonitor);
            // tabControlMasivo
            this.tabControlMasivo.Name = "tabControlMasivo";
            this.tabControlMasivo.Location = new System.Drawing.Point(5, 5);
            this.tabControlMasivo.Size = new System.Drawing.Size(980, 630);
            this.tabMasivo.Controls.Add(this.tabControlMasivo);
            // tabSesion
            this.tabSesion.Name = "tabSesion";
            this.tabSesion.Text = "Sesión";
            this.tabControlMasivo.Controls.Add(this.tabSesion);
            // tabCarga
            this.tabCarga.Name = "tabCarga";
            this.tabCarga.Text = "Cargar Lote";
            this.tabControlMasivo.Controls.Add(this.tabCarga);
            // tabEstado
            this.tabEstado.Name = "tabEstado";
            this.tabEstado.Text = "Estado de Lotes";
            this.tabControlMasivo.Controls.Add(this.tabEstado);
            // lblUsuario
            this.lblUsuario.Name = "lblUsuario";
            this.lblUsuario.Location = new System.Drawing.Point(10, 15);
            this.lblUsuario.Size = new System.Drawing.Size(90, 20);
            this.lblUsuario.Text = "Usuario:";
            this.tabSesion.Controls.Add(this.lblUsuario);
            // txtUsuario
            this.txtUsuario.Name = "txtUsuario";
            this.txtUsuario.Location = new System.Drawing.Point(110, 12);
            this.txtUsuario.Size = new System.Drawing.Size(200, 24);
            this.tabSesion.Controls.Add(this.txtUsuario);
            // lblPassword
            this.lblPassword.Name = "lblPassword";
            this.lblPassword.Location = new System.Drawing.Point(10, 45);
            this.lblPassword.Size = new System.Drawing.Size(90, 20);
            this.lblPassword.Text = "Contraseña:";
            this.tabSesion.Controls.Add(this.lblPassword);
            // txtPassword
            this.txtPassword.Name = "txtPassword";
            this.txtPassword.Location = new System.Drawing.Point(110, 42);
            this.txtPassword.Size = new System.Drawing.Size(200, 24);
            this.txtPassword.PasswordChar = '*';
            this.tabSesion.Controls.Add(this.txtPassword);
            // cmdLogin
            this.cmdLogin.Name = "cmdLogin";
            this.cmdLogin.Location = new System.Drawing.Point(110, 75);
            this.cmdLogin.Size = new System.Drawing.Size(120, 28);
            this.cmdLogin.Text = "Login";
            this.tabSesion.Controls.Add(this.cmdLogin);
            // label3
            this.label3.Name = "label3";
            this.label3.Location = new System.Drawing.Point(10, 15);
            this.label3.Size = new System.Drawing.Size(115, 20);
            this.label3.Text = "Nombre del lote:";
            this.tabCarga.Controls.Add(this.label3);
            // txtNombreLote
            this.txtNombreLote.Name = "txtNombreLote";
            this.txtNombreLote.Location = new System.Drawing.Point(130, 12);
            this.txtNombreLote.Size = new System.Drawing.Size(250, 24);
            this.tabCarga.Controls.Add(this.txtNombreLote);
            // btnValidarNombreLote
            this.btnValidarNombreLote.Name = "btnValidarNombreLote";
            this.btnValidarNombreLote.Location = new System.Drawing.Point(390, 10);
            this.btnValidarNombreLote.Size = new System.Drawing.Size(130, 28);
            this.btnValidarNombreLote.Text = "Validar nombre";
            this.tabCarga.Controls.Add(this.btnValidarNombreLote);
            // lblArchivo
            this.lblArchivo.Name = "lblArchivo";
            this.lblArchivo.Location = new System.Drawing.Point(10, 50);
            this.lblArchivo.Size = new System.Drawing.Size(115, 20);
            this.lblArchivo.Text = "Archivo (CSV):";
            this.tabCarga.Controls.Add(this.lblArchivo);
            // txtFileName
            this.txtFileName.Name = "txtFileName";
            this.txtFileName.Location = new System.Drawing.Point(130, 47);
            this.txtFileName.Size = new System.Drawing.Size(400, 24);
            this.tabCarga.Controls.Add(this.txtFileName);
            // btnBuscarArchivo
            this.btnBuscarArchivo.Name = "btnBuscarArchivo";
            this.btnBuscarArchivo.Location = new System.Drawing.Point(540, 45);
            this.btnBuscarArchivo.Size = new System.Drawing.Size(40, 28);
            this.btnBuscarArchivo.Text = "...";
            this.tabCarga.Controls.Add(this.btnBuscarArchivo);
            // cmdCargarLote
            this.cmdCargarLote.Name = "cmdCargarLote";
            this.cmdCargarLote.Location = new System.Drawing.Point(130, 80);
            this.cmdCargarLote.Size = new System.Drawing.Size(150, 28);
            this.cmdCargarLote.Text = "Cargar Lote";
            this.tabCarga.Controls.Add(this.cmdCargarLote);
            // lblEstadoCarga
            this.lblEstadoCarga.Name = "lblEstadoCarga";
            this.lblEstadoCarga.Location = new System.Drawing.Point(10, 120);
            this.lblEstadoCarga.Size = new System.Drawing.Size(900, 40);
            this.lblEstadoCarga.Text = "";
            this.tabCarga.Controls.Add(this.lblEstadoCarga);
            // lblDesde
            this.lblDesde.Name = "lblDesde";
            this.lblDesde.Location = new System.Drawing.Point(10, 15);
            this.lblDesde.Size = new System.Drawing.Size(55, 20);
            this.lblDesde.Text = "Desde:";
            this.tabEstado.Controls.Add(this.lblDesde);
            // dateTimePickerFrom
            this.dateTimePickerFrom.Name = "dateTimePickerFrom";
            this.dateTimePickerFrom.Location = new System.Drawing.Point(70, 12);
            this.dateTimePickerFrom.Size = new System.Drawing.Size(120, 24);
            this.dateTimePickerFrom.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.tabEstado.Controls.Add(this.dateTimePickerFrom);
            // lblHasta
            this.lblHasta.Name = "lblHasta";
            this.lblHasta.Location = new System.Drawing.Point(200, 15);
            this.lblHasta.Size = new System.Drawing.Size(50, 20);
            this.lblHasta.Text = "Hasta:";
            this.tabEstado.Controls.Add(this.lblHasta);
            // dateTimePickerTo
            this.dateTimePickerTo.Name = "dateTimePickerTo";
            this.dateTimePickerTo.Location = new System.Drawing.Point(250, 12);
            this.dateTimePickerTo.Size = new System.Drawing.Size(120, 24);
            this.dateTimePickerTo.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.tabEstado.Controls.Add(this.dateTimePickerTo);
            // cmbUsuarios
            this.cmbUsuarios.Name = "cmbUsuarios";
            this.cmbUsuarios.Location = new System.Drawing.Point(380, 12);
            this.cmbUsuarios.Size = new System.Drawing.Size(170, 24);
            this.cmbUsuarios.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tabEstado.Controls.Add(this.cmbUsuarios);
            // cmdEstadoFiltrar
            this.cmdEstadoFiltrar.Name = "cmdEstadoFiltrar";
            this.cmdEstadoFiltrar.Location = new System.Drawing.Point(560, 10);
            this.cmdEstadoFiltrar.Size = new System.Drawing.Size(100, 28);
            this.cmdEstadoFiltrar.Text = "Filtrar";
            this.tabEstado.Controls.Add(this.cmdEstadoFiltrar);
            // treeLotes
            this.treeLotes.Name = "treeLotes";
            this.treeLotes.Location = new System.Drawing.Point(10, 45);
            this.treeLotes.Size = new System.Drawing.Size(280, 545);
            this.treeLotes.HideSelection = false;
            this.tabEstado.Controls.Add(this.treeLotes);
            // lblLoteNombre
            this.lblLoteNombre.Name = "lblLoteNombre";
            this.lblLoteNombre.Location = new System.Drawing.Point(300, 48);
            this.lblLoteNombre.Size = new System.Drawing.Size(105, 20);
            this.lblLoteNombre.Text = "Lote:";
            this.tabEstado.Controls.Add(this.lblLoteNombre);
            // txtLoteNombre
            this.txtLoteNombre.Name = "txtLoteNombre";
            this.txtLoteNombre.Location = new System.Drawing.Point(410, 45);
            this.txtLoteNombre.Size = new System.Drawing.Size(330, 24);
            this.txtLoteNombre.ReadOnly = true;
            this.tabEstado.Controls.Add(this.txtLoteNombre);
            // lblLoteEstadoActual
            this.lblLoteEstadoActual.Name = "lblLoteEstadoActual";
            this.lblLoteEstadoActual.Location = new System.Drawing.Point(300, 78);
            this.lblLoteEstadoActual.Size = new System.Drawing.Size(105, 20);
            this.lblLoteEstadoActual.Text = "Estado:";
            this.tabEstado.Controls.Add(this.lblLoteEstadoActual);
            // txtLoteEstadoActual
            this.txtLoteEstadoActual.Name = "txtLoteEstadoActual";
            this.txtLoteEstadoActual.Location = new System.Drawing.Point(410, 75);
            this.txtLoteEstadoActual.Size = new System.Drawing.Size(330, 24);
            this.txtLoteEstadoActual.ReadOnly = true;
            this.tabEstado.Controls.Add(this.txtLoteEstadoActual);
            // lblLoteFechaHora
            this.lblLoteFechaHora.Name = "lblLoteFechaHora";
            this.lblLoteFechaHora.Location = new System.Drawing.Point(300, 108);
            this.lblLoteFechaHora.Size = new System.Drawing.Size(105, 20);
            this.lblLoteFechaHora.Text = "Fecha y hora:";
            this.tabEstado.Controls.Add(this.lblLoteFechaHora);
            // txtLoteFechaHora
            this.txtLoteFechaHora.Name = "txtLoteFechaHora";
            this.txtLoteFechaHora.Location = new System.Drawing.Point(410, 105);
            this.txtLoteFechaHora.Size = new System.Drawing.Size(330, 24);
            this.txtLoteFechaHora.ReadOnly = true;
            this.tabEstado.Controls.Add(this.txtLoteFechaHora);
            // lblLoteDuracion
            this.lblLoteDuracion.Name = "lblLoteDuracion";
            this.lblLoteDuracion.Location = new System.Drawing.Point(300, 138);
            this.lblLoteDuracion.Size = new System.Drawing.Size(105, 20);
            this.lblLoteDuracion.Text = "Duración:";
            this.tabEstado.Controls.Add(this.lblLoteDuracion);
            // txtLoteDuracion
            this.txtLoteDuracion.Name = "txtLoteDuracion";
            this.txtLoteDuracion.Location = new System.Drawing.Point(410, 135);
            this.txtLoteDuracion.Size = new System.Drawing.Size(330, 24);
            this.txtLoteDuracion.ReadOnly = true;
            this.tabEstado.Controls.Add(this.txtLoteDuracion);
            // lblLoteCantidad
            this.lblLoteCantidad.Name = "lblLoteCantidad";
            this.lblLoteCantidad.Location = new System.Drawing.Point(300, 168);
            this.lblLoteCantidad.Size = new System.Drawing.Size(105, 20);
            this.lblLoteCantidad.Text = "Cantidad:";
            this.tabEstado.Controls.Add(this.lblLoteCantidad);
            // txtLoteCantidad
            this.txtLoteCantidad.Name = "txtLoteCantidad";
            this.txtLoteCantidad.Location = new System.Drawing.Point(410, 165);
            this.txtLoteCantidad.Size = new System.Drawing.Size(330, 24);
            this.txtLoteCantidad.ReadOnly = true;
            this.tabEstado.Controls.Add(this.txtLoteCantidad);
            // lblRuta
            this.lblRuta.Name = "lblRuta";
            this.lblRuta.Location = new System.Drawing.Point(300, 198);
            this.lblRuta.Size = new System.Drawing.Size(105, 20);
            this.lblRuta.Text = "Ruta de salida:";
            this.tabEstado.Controls.Add(this.lblRuta);
            // txtRuta
            this.txtRuta.Name = "txtRuta";
            this.txtRuta.Location = new System.Drawing.Point(410, 195);
            this.txtRuta.Size = new System.Drawing.Size(330, 24);
            this.tabEstado.Controls.Add(this.txtRuta);
            // cmdRefrescar
            this.cmdRefrescar.Name = "cmdRefrescar";
            this.cmdRefrescar.Location = new System.Drawing.Point(750, 43);
            this.cmdRefrescar.Size = new System.Drawing.Size(120, 28);
            this.cmdRefrescar.Text = "Refrescar";
            this.cmdRefrescar.Enabled = false;
            this.tabEstado.Controls.Add(this.cmdRefrescar);
            // cmdProcesarSalida
            this.cmdProcesarSalida.Name = "cmdProcesarSalida";
            this.cmdProcesarSalida.Location = new System.Drawing.Point(750, 75);
            this.cmdProcesarSalida.Size = new System.Drawing.Size(120, 28);
            this.cmdProcesarSalida.Text = "Procesar Salida";
            this.cmdProcesarSalida.Enabled = false;
            this.tabEstado.Controls.Add(this.cmdProcesarSalida);
            // chartEstadoProcesamiento
            this.chartEstadoProcesamiento.Name = "chartEstadoProcesamiento";
            this.chartEstadoProcesamiento.Location = new System.Drawing.Point(300, 230);
            this.chartEstadoProcesamiento.Size = new System.Drawing.Size(660, 360);
            this.tabEstado.Controls.Add(this.chartEstadoProcesamiento);
            // timerEstado
            this.timerEstado.Interval = 1000;
            this.tabControlMasivo.Selecting += new System.Windows.Forms.TabControlCancelEventHandler(this.tabControlMasivo_Selecting);
            this.cmdLogin.Click += new System.EventHandler(this.cmdLogin_Click);
            this.label3.Click += new System.EventHandler(this.label3_Click);
            this.txtNombreLote.TextChanged += new System.EventHandler(this.textBox1_TextChanged);
            this.btnValidarNombreLote.Click += new System.EventHandler(this.btnValidarNombreLote_Click);
            this.btnBuscarArchivo.Click += new System.EventHandler(this.btnBuscarArchivo_Click);
            this.cmdCargarLote.Click += new System.EventHandler(this.cmdCargarLote_Click);
            this.cmdEstadoFiltrar.Click += new System.EventHandler(this.cmdEstadoFiltrar_Click);
            this.treeLotes.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeLotes_AfterSelect);
            this.txtLoteFechaHora.TextChanged += new System.EventHandler(this.txtLoteFechaHora_TextChanged);
            this.cmdRefrescar.Click += new System.EventHandler(this.cmdRefrescar_Click);
            this.cmdIniciar.Click += new System.EventHandler(this.cmdIniciar_Click);
            this.cmdDetener.Click += new System.EventHandler(this.cmdDetener_Click);
            this.chkGaudiIntegrado.CheckedChanged += new System.EventHandler(this.chkGaudiIntegrado_CheckedChanged);
            this.chkControlEsperaSugef.CheckedChanged += new System.EventHandler(this.chkControlEsperaSugef_CheckedChanged);
            this.nudDelayRemoto.ValueChanged += new System.EventHandler(this.nudDelayRemoto_ValueChanged);
            this.timerEstado.Tick += new System.EventHandler(this.timerEstado_Tick);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Form1_FormClosing);
            // Form1
            this.ClientSize = new System.Drawing.Size(1000, 680);
            this.Name = "Form1";
            this.Text = "Monitor SUGEF";
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.TabControl tabControlPrincipal;
        private System.Windows.Forms.TabPage tabMonitor;
        private System.Windows.Forms.TabPage tabMasivo;
        private System.Windows.Forms.Label lblCertificado;
        private System.Windows.Forms.ComboBox cmbCertificados;
        private System.Windows.Forms.Label lblPin;
        private System.Windows.Forms.TextBox txtPin;
        private System.Windows.Forms.Label lblHilos;
        private System.Windows.Forms.NumericUpDown nudHilos;
        private System.Windows.Forms.CheckBox chkGaudiIntegrado;
        private System.Windows.Forms.Button cmdIniciar;
        private System.Windows.Forms.Button cmdDetener;
        private System.Windows.Forms.CheckBox chkControlEsperaSugef;
        private System.Windows.Forms.Label lblDelayRemoto;
        private System.Windows.Forms.NumericUpDown nudDelayRemoto;
        private System.Windows.Forms.Label lblThrottle;
        private System.Windows.Forms.ListBox lstHilos;
        private System.Windows.Forms.TextBox txtMonitor;
        private System.Windows.Forms.TabControl tabControlMasivo;
        private System.Windows.Forms.TabPage tabSesion;
        private System.Windows.Forms.TabPage tabCarga;
        private System.Windows.Forms.TabPage tabEstado;
        private System.Windows.Forms.Label lblUsuario;
        private System.Windows.Forms.TextBox txtUsuario;
        private System.Windows.Forms.Label lblPassword;
        private System.Windows.Forms.TextBox txtPassword;
        private System.Windows.Forms.Button cmdLogin;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox txtNombreLote;
        private System.Windows.Forms.Button btnValidarNombreLote;
        private System.Windows.Forms.Label lblArchivo;
        private System.Windows.Forms.TextBox txtFileName;
        private System.Windows.Forms.Button btnBuscarArchivo;
        private System.Windows.Forms.Button cmdCargarLote;
        private System.Windows.Forms.Label lblEstadoCarga;
        private System.Windows.Forms.Label lblDesde;
        private System.Windows.Forms.DateTimePicker dateTimePickerFrom;
        private System.Windows.Forms.Label lblHasta;
        private System.Windows.Forms.DateTimePicker dateTimePickerTo;
        private System.Windows.Forms.ComboBox cmbUsuarios;
        private System.Windows.Forms.Button cmdEstadoFiltrar;
        private System.Windows.Forms.TreeView treeLotes;
        private System.Windows.Forms.Label lblLoteNombre;
        private System.Windows.Forms.TextBox txtLoteNombre;
        private System.Windows.Forms.Label lblLoteEstadoActual;
        private System.Windows.Forms.TextBox txtLoteEstadoActual;
        private System.Windows.Forms.Label lblLoteFechaHora;
        private System.Windows.Forms.TextBox txtLoteFechaHora;
        private System.Windows.Forms.Label lblLoteDuracion;
        private System.Windows.Forms.TextBox txtLoteDuracion;
        private System.Windows.Forms.Label lblLoteCantidad;
        private System.Windows.Forms.TextBox txtLoteCantidad;
        private System.Windows.Forms.Label lblRuta;
        private System.Windows.Forms.TextBox txtRuta;
        private System.Windows.Forms.Button cmdRefrescar;
        private System.Windows.Forms.Button cmdProcesarSalida;
        private System.Windows.Forms.DataVisualization.Charting.Chart chartEstadoProcesamiento;
        private System.Windows.Forms.Timer timerEstado;
    }
}
