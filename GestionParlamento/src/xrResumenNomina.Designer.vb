<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Class xrResumenNomina
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the XtraReport designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the XtraReport designer
    'It can be modified using the XtraReport designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim XrSummary4 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary1 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary5 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary2 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary3 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary6 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary7 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary8 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary9 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary10 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xrResumenNomina))
        Me.tableCell17 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.totaldevengadocero = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell12 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell115 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.totalliquidocero = New DevExpress.XtraReports.UI.FormattingRule()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.Title = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.tableCell28 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TOTALNOCOTIZABLECERO = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell14 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.tableCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell100 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell101 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell102 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell104 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell103 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.pageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.DetailReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail1 = New DevExpress.XtraReports.UI.DetailBand()
        Me.DetailReport1 = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.Detail2 = New DevExpress.XtraReports.UI.DetailBand()
        Me.table3 = New DevExpress.XtraReports.UI.XRTable()
        Me.tableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.tableCell18 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell19 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.estaciaymanutencionvacia = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.kilometrocero = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell22 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.variosnocotcero = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell23 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.peajecero = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell24 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.dietasespecialescero = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell25 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell26 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.descuentocero = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell27 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.baseirpf0 = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell21 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell116 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.GroupFooter1 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.line1 = New DevExpress.XtraReports.UI.XRLine()
        Me.table2 = New DevExpress.XtraReports.UI.XRTable()
        Me.tableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.tableCell7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell29 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell11 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.tableCell13 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TOTALDIETASESPECIALESCERO = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell15 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.totaldescuentoscero = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell16 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.totalbaseirpfcero = New DevExpress.XtraReports.UI.FormattingRule()
        Me.tableCell20 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.objectDataSource2 = New DevExpress.DataAccess.ObjectBinding.ObjectDataSource(Me.components)
        Me.GroupHeader2 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.label19 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.table1 = New DevExpress.XtraReports.UI.XRTable()
        Me.pictureBox1 = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.pageInfo2 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.silacabeseraestavacia = New DevExpress.XtraReports.UI.FormattingRule()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.formattingRule2 = New DevExpress.XtraReports.UI.FormattingRule()
        Me.DataField = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.formattingRule1 = New DevExpress.XtraReports.UI.FormattingRule()
        Me.label4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.PageInfo = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.FieldCaption = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.label5 = New DevExpress.XtraReports.UI.XRLabel()
        Me.label6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        CType(Me.table3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.table2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.objectDataSource2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.table1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'tableCell17
        '
        Me.tableCell17.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.Nombre")})
        Me.tableCell17.Dpi = 100.0!
        Me.tableCell17.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell17.ForeColor = System.Drawing.Color.Black
        Me.tableCell17.Multiline = True
        Me.tableCell17.Name = "tableCell17"
        Me.tableCell17.StylePriority.UseFont = False
        Me.tableCell17.StylePriority.UseForeColor = False
        Me.tableCell17.StylePriority.UseTextAlignment = False
        Me.tableCell17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.tableCell17.Weight = 0.49465607035984972R
        '
        'totaldevengadocero
        '
        Me.totaldevengadocero.Condition = "[Cabeceras.TotalDevengado] == 0"
        Me.totaldevengadocero.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.totaldevengadocero.Name = "totaldevengadocero"
        '
        'tableCell12
        '
        Me.tableCell12.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.PeajeAutopista")})
        Me.tableCell12.Dpi = 100.0!
        Me.tableCell12.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell12.Multiline = True
        Me.tableCell12.Name = "tableCell12"
        Me.tableCell12.StylePriority.UseFont = False
        Me.tableCell12.StylePriority.UseTextAlignment = False
        XrSummary4.FormatString = "{0:#,###.#0}"
        XrSummary4.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.tableCell12.Summary = XrSummary4
        Me.tableCell12.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell12.Weight = 0.11970270624775037R
        '
        'tableCell115
        '
        Me.tableCell115.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.TotalLiquido", "{0:#,###.#0}")})
        Me.tableCell115.Dpi = 100.0!
        Me.tableCell115.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell115.FormattingRules.Add(Me.totalliquidocero)
        Me.tableCell115.Name = "tableCell115"
        Me.tableCell115.StylePriority.UseFont = False
        Me.tableCell115.StylePriority.UseTextAlignment = False
        Me.tableCell115.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell115.Weight = 0.15285419852426693R
        '
        'totalliquidocero
        '
        Me.totalliquidocero.Condition = "[Cabeceras.TotalLiquido] == 0"
        Me.totalliquidocero.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.totalliquidocero.Name = "totalliquidocero"
        '
        'TopMargin
        '
        Me.TopMargin.Dpi = 100.0!
        Me.TopMargin.HeightF = 29.0!
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.TopMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'Title
        '
        Me.Title.BackColor = System.Drawing.Color.Transparent
        Me.Title.BorderColor = System.Drawing.Color.Black
        Me.Title.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.Title.BorderWidth = 1.0!
        Me.Title.Font = New DevExpress.Drawing.DXFont("Times New Roman", 20.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Title.ForeColor = System.Drawing.Color.Maroon
        Me.Title.Name = "Title"
        '
        'tableCell28
        '
        Me.tableCell28.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.TotalLiquido")})
        Me.tableCell28.Dpi = 100.0!
        Me.tableCell28.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell28.Name = "tableCell28"
        Me.tableCell28.StylePriority.UseFont = False
        Me.tableCell28.StylePriority.UseTextAlignment = False
        XrSummary1.FormatString = "{0:#,###.#0}"
        XrSummary1.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.tableCell28.Summary = XrSummary1
        Me.tableCell28.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell28.Weight = 0.15285392573319145R
        '
        'TOTALNOCOTIZABLECERO
        '
        Me.TOTALNOCOTIZABLECERO.Condition = "[].Sum([Cabeceras.VariosNoCotizable]) == 0"
        Me.TOTALNOCOTIZABLECERO.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.TOTALNOCOTIZABLECERO.Name = "TOTALNOCOTIZABLECERO"
        '
        'tableCell14
        '
        Me.tableCell14.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.TotalDevengado")})
        Me.tableCell14.Dpi = 100.0!
        Me.tableCell14.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell14.Multiline = True
        Me.tableCell14.Name = "tableCell14"
        Me.tableCell14.StylePriority.UseFont = False
        Me.tableCell14.StylePriority.UseTextAlignment = False
        XrSummary5.FormatString = "{0:#,###.#0}"
        XrSummary5.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.tableCell14.Summary = XrSummary5
        Me.tableCell14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell14.Weight = 0.14767625082117966R
        '
        'tableRow1
        '
        Me.tableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.tableCell1, Me.tableCell4, Me.tableCell2, Me.tableCell5, Me.tableCell3, Me.tableCell8, Me.tableCell9, Me.tableCell10, Me.tableCell100, Me.tableCell101, Me.tableCell102, Me.tableCell104, Me.tableCell103})
        Me.tableRow1.Dpi = 100.0!
        Me.tableRow1.Name = "tableRow1"
        Me.tableRow1.Weight = 1.0R
        '
        'tableCell1
        '
        Me.tableCell1.Dpi = 100.0!
        Me.tableCell1.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell1.ForeColor = System.Drawing.Color.Black
        Me.tableCell1.Multiline = True
        Me.tableCell1.Name = "tableCell1"
        Me.tableCell1.StylePriority.UseFont = False
        Me.tableCell1.StylePriority.UseForeColor = False
        Me.tableCell1.StylePriority.UseTextAlignment = False
        Me.tableCell1.Text = "NOMBRE"
        Me.tableCell1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell1.Weight = 0.63628545475491388R
        '
        'tableCell4
        '
        Me.tableCell4.Dpi = 100.0!
        Me.tableCell4.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell4.ForeColor = System.Drawing.Color.Black
        Me.tableCell4.Multiline = True
        Me.tableCell4.Name = "tableCell4"
        Me.tableCell4.StylePriority.UseFont = False
        Me.tableCell4.StylePriority.UseForeColor = False
        Me.tableCell4.StylePriority.UseTextAlignment = False
        Me.tableCell4.Text = "FORMACION POLITICA"
        Me.tableCell4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell4.Weight = 0.45309480478567548R
        '
        'tableCell2
        '
        Me.tableCell2.Dpi = 100.0!
        Me.tableCell2.Font = New DevExpress.Drawing.DXFont("Arial", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell2.ForeColor = System.Drawing.Color.Black
        Me.tableCell2.Name = "tableCell2"
        Me.tableCell2.StylePriority.UseFont = False
        Me.tableCell2.StylePriority.UseForeColor = False
        Me.tableCell2.StylePriority.UseTextAlignment = False
        Me.tableCell2.Text = "ESTANCIA Y MANUTENCION"
        Me.tableCell2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell2.Weight = 0.20005960393300604R
        '
        'tableCell5
        '
        Me.tableCell5.Dpi = 100.0!
        Me.tableCell5.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell5.Name = "tableCell5"
        Me.tableCell5.StylePriority.UseFont = False
        Me.tableCell5.StylePriority.UseTextAlignment = False
        Me.tableCell5.Text = "KILOMETROS"
        Me.tableCell5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell5.Weight = 0.1778926089579037R
        '
        'tableCell3
        '
        Me.tableCell3.Dpi = 100.0!
        Me.tableCell3.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell3.Name = "tableCell3"
        Me.tableCell3.StylePriority.UseFont = False
        Me.tableCell3.StylePriority.UseTextAlignment = False
        Me.tableCell3.Text = "VARIOS NO COTIZABLE"
        Me.tableCell3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell3.Weight = 0.1778926089579037R
        '
        'tableCell8
        '
        Me.tableCell8.Dpi = 100.0!
        Me.tableCell8.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell8.Multiline = True
        Me.tableCell8.Name = "tableCell8"
        Me.tableCell8.StylePriority.UseFont = False
        Me.tableCell8.StylePriority.UseTextAlignment = False
        Me.tableCell8.Text = "PEAJE AUTOPISTA"
        Me.tableCell8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell8.Weight = 0.15397571835633084R
        '
        'tableCell9
        '
        Me.tableCell9.Dpi = 100.0!
        Me.tableCell9.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell9.Multiline = True
        Me.tableCell9.Name = "tableCell9"
        Me.tableCell9.StylePriority.UseFont = False
        Me.tableCell9.StylePriority.UseTextAlignment = False
        Me.tableCell9.Text = "DIETAS ESPECIALES"
        Me.tableCell9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell9.Weight = 0.20282093862759631R
        '
        'tableCell10
        '
        Me.tableCell10.Dpi = 100.0!
        Me.tableCell10.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell10.Multiline = True
        Me.tableCell10.Name = "tableCell10"
        Me.tableCell10.StylePriority.UseFont = False
        Me.tableCell10.StylePriority.UseTextAlignment = False
        Me.tableCell10.Text = "TOTAL DEVENGADO" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.tableCell10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell10.Weight = 0.18995832944587598R
        '
        'tableCell100
        '
        Me.tableCell100.Dpi = 100.0!
        Me.tableCell100.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell100.Name = "tableCell100"
        Me.tableCell100.StylePriority.UseFont = False
        Me.tableCell100.StylePriority.UseTextAlignment = False
        Me.tableCell100.Text = "DESCUENTOS"
        Me.tableCell100.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell100.Weight = 0.18328856323624776R
        '
        'tableCell101
        '
        Me.tableCell101.Dpi = 100.0!
        Me.tableCell101.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell101.Name = "tableCell101"
        Me.tableCell101.StylePriority.UseFont = False
        Me.tableCell101.StylePriority.UseTextAlignment = False
        Me.tableCell101.Text = "BASE IRPF"
        Me.tableCell101.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell101.Weight = 0.1532755120481134R
        '
        'tableCell102
        '
        Me.tableCell102.Dpi = 100.0!
        Me.tableCell102.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell102.Multiline = True
        Me.tableCell102.Name = "tableCell102"
        Me.tableCell102.StylePriority.UseFont = False
        Me.tableCell102.StylePriority.UseTextAlignment = False
        Me.tableCell102.Text = "IRPF"
        Me.tableCell102.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell102.Weight = 0.16950828954339958R
        '
        'tableCell104
        '
        Me.tableCell104.Dpi = 100.0!
        Me.tableCell104.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell104.Multiline = True
        Me.tableCell104.Name = "tableCell104"
        Me.tableCell104.StylePriority.UseFont = False
        Me.tableCell104.StylePriority.UseTextAlignment = False
        Me.tableCell104.Text = "TOTAL LIQUIDO"
        Me.tableCell104.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell104.Weight = 0.1966192210784944R
        '
        'tableCell103
        '
        Me.tableCell103.Dpi = 100.0!
        Me.tableCell103.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell103.Name = "tableCell103"
        Me.tableCell103.StylePriority.UseFont = False
        Me.tableCell103.StylePriority.UseTextAlignment = False
        Me.tableCell103.Text = "ASISTENCIA"
        Me.tableCell103.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.tableCell103.Weight = 0.49928159150700711R
        '
        'pageInfo1
        '
        Me.pageInfo1.Dpi = 100.0!
        Me.pageInfo1.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 8.0!)
        Me.pageInfo1.LocationFloat = New DevExpress.Utils.PointFloat(1019.704!, 10.41667!)
        Me.pageInfo1.Name = "pageInfo1"
        Me.pageInfo1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.pageInfo1.RunningBand = Me.DetailReport
        Me.pageInfo1.SizeF = New System.Drawing.SizeF(36.61914!, 23.0!)
        Me.pageInfo1.StylePriority.UseFont = False
        Me.pageInfo1.StylePriority.UseTextAlignment = False
        Me.pageInfo1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'DetailReport
        '
        Me.DetailReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail1, Me.DetailReport1, Me.GroupHeader2})
        Me.DetailReport.DataSource = Me.objectDataSource2
        Me.DetailReport.Dpi = 100.0!
        Me.DetailReport.FormattingRules.Add(Me.silacabeseraestavacia)
        Me.DetailReport.Level = 0
        Me.DetailReport.Name = "DetailReport"
        '
        'Detail1
        '
        Me.Detail1.BorderWidth = 0.0!
        Me.Detail1.Dpi = 100.0!
        Me.Detail1.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.Detail1.HeightF = 0.0!
        Me.Detail1.KeepTogether = True
        Me.Detail1.KeepTogetherWithDetailReports = True
        Me.Detail1.Name = "Detail1"
        Me.Detail1.StylePriority.UseBorderWidth = False
        Me.Detail1.StylePriority.UseFont = False
        '
        'DetailReport1
        '
        Me.DetailReport1.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail2, Me.GroupFooter1})
        Me.DetailReport1.BorderWidth = 0.0!
        Me.DetailReport1.DataMember = "Cabeceras"
        Me.DetailReport1.DataSource = Me.objectDataSource2
        Me.DetailReport1.Dpi = 100.0!
        Me.DetailReport1.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.DetailReport1.Level = 0
        Me.DetailReport1.Name = "DetailReport1"
        '
        'Detail2
        '
        Me.Detail2.BorderWidth = 0.0!
        Me.Detail2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.table3})
        Me.Detail2.Dpi = 100.0!
        Me.Detail2.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.Detail2.HeightF = 10.0!
        Me.Detail2.Name = "Detail2"
        Me.Detail2.SnapLinePadding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 4, 4, 100.0!)
        Me.Detail2.SortFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("AplicacionPresupuestaria", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.Detail2.StylePriority.UseBorderWidth = False
        Me.Detail2.StylePriority.UseFont = False
        '
        'table3
        '
        Me.table3.BackColor = System.Drawing.Color.Transparent
        Me.table3.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.table3.Dpi = 100.0!
        Me.table3.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.table3.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.table3.Name = "table3"
        Me.table3.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.tableRow3})
        Me.table3.SizeF = New System.Drawing.SizeF(1091.339!, 9.585347!)
        Me.table3.StylePriority.UseBackColor = False
        Me.table3.StylePriority.UseBorders = False
        Me.table3.StylePriority.UseFont = False
        Me.table3.StylePriority.UseTextAlignment = False
        Me.table3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'tableRow3
        '
        Me.tableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.tableCell17, Me.tableCell18, Me.tableCell19, Me.tableCell6, Me.tableCell22, Me.tableCell23, Me.tableCell24, Me.tableCell25, Me.tableCell26, Me.tableCell27, Me.tableCell21, Me.tableCell115, Me.tableCell116})
        Me.tableRow3.Dpi = 100.0!
        Me.tableRow3.Name = "tableRow3"
        Me.tableRow3.Weight = 1.0R
        '
        'tableCell18
        '
        Me.tableCell18.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.FormacionPolitica")})
        Me.tableCell18.Dpi = 100.0!
        Me.tableCell18.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell18.ForeColor = System.Drawing.Color.Black
        Me.tableCell18.Name = "tableCell18"
        Me.tableCell18.StylePriority.UseFont = False
        Me.tableCell18.StylePriority.UseForeColor = False
        Me.tableCell18.StylePriority.UseTextAlignment = False
        Me.tableCell18.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.tableCell18.Weight = 0.34626985464028968R
        '
        'tableCell19
        '
        Me.tableCell19.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.EstanciaYManutencion", "{0:#,###.#0}")})
        Me.tableCell19.Dpi = 100.0!
        Me.tableCell19.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell19.FormattingRules.Add(Me.estaciaymanutencionvacia)
        Me.tableCell19.Name = "tableCell19"
        Me.tableCell19.StylePriority.UseFont = False
        Me.tableCell19.StylePriority.UseTextAlignment = False
        Me.tableCell19.Text = " "
        Me.tableCell19.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell19.Weight = 0.15506003614085057R
        '
        'estaciaymanutencionvacia
        '
        Me.estaciaymanutencionvacia.Condition = "[Cabeceras.EstanciaYManutencion] == 0"
        Me.estaciaymanutencionvacia.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.estaciaymanutencionvacia.Name = "estaciaymanutencionvacia"
        '
        'tableCell6
        '
        Me.tableCell6.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.Kilometros", "{0:#,###.#0}")})
        Me.tableCell6.Dpi = 100.0!
        Me.tableCell6.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell6.FormattingRules.Add(Me.kilometrocero)
        Me.tableCell6.Name = "tableCell6"
        Me.tableCell6.StylePriority.UseFont = False
        Me.tableCell6.StylePriority.UseTextAlignment = False
        Me.tableCell6.Text = "tableCell6"
        Me.tableCell6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell6.Weight = 0.13829599120473046R
        '
        'kilometrocero
        '
        Me.kilometrocero.Condition = "[Cabeceras.Kilometros] == 0"
        Me.kilometrocero.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.kilometrocero.Name = "kilometrocero"
        '
        'tableCell22
        '
        Me.tableCell22.CanGrow = False
        Me.tableCell22.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.VariosNoCotizable", "{0:#,###.#0}")})
        Me.tableCell22.Dpi = 100.0!
        Me.tableCell22.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell22.FormattingRules.Add(Me.variosnocotcero)
        Me.tableCell22.Name = "tableCell22"
        Me.tableCell22.StylePriority.UseFont = False
        Me.tableCell22.StylePriority.UseTextAlignment = False
        Me.tableCell22.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell22.Weight = 0.13829599120473046R
        Me.tableCell22.WordWrap = False
        '
        'variosnocotcero
        '
        Me.variosnocotcero.Condition = "[Cabeceras.VariosNoCotizable] == 0"
        Me.variosnocotcero.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.variosnocotcero.Name = "variosnocotcero"
        '
        'tableCell23
        '
        Me.tableCell23.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.PeajeAutopista", "{0:#,###.#0}")})
        Me.tableCell23.Dpi = 100.0!
        Me.tableCell23.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell23.FormattingRules.Add(Me.peajecero)
        Me.tableCell23.Multiline = True
        Me.tableCell23.Name = "tableCell23"
        Me.tableCell23.StylePriority.UseFont = False
        Me.tableCell23.StylePriority.UseTextAlignment = False
        Me.tableCell23.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.tableCell23.Weight = 0.11970270624775037R
        '
        'peajecero
        '
        Me.peajecero.Condition = "[Cabeceras.PeajeAutopista] == 0"
        Me.peajecero.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.peajecero.Name = "peajecero"
        '
        'tableCell24
        '
        Me.tableCell24.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.DietasEspeciales", "{0:#,###.#0}")})
        Me.tableCell24.Dpi = 100.0!
        Me.tableCell24.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell24.FormattingRules.Add(Me.dietasespecialescero)
        Me.tableCell24.Multiline = True
        Me.tableCell24.Name = "tableCell24"
        Me.tableCell24.StylePriority.UseFont = False
        Me.tableCell24.StylePriority.UseTextAlignment = False
        Me.tableCell24.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell24.Weight = 0.15767554893710262R
        '
        'dietasespecialescero
        '
        Me.dietasespecialescero.Condition = "[Cabeceras.DietasEspeciales] == 0"
        Me.dietasespecialescero.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.dietasespecialescero.Name = "dietasespecialescero"
        '
        'tableCell25
        '
        Me.tableCell25.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.TotalDevengado", "{0:#,###.#0}")})
        Me.tableCell25.Dpi = 100.0!
        Me.tableCell25.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell25.FormattingRules.Add(Me.totaldevengadocero)
        Me.tableCell25.Multiline = True
        Me.tableCell25.Name = "tableCell25"
        Me.tableCell25.StylePriority.UseFont = False
        Me.tableCell25.StylePriority.UseTextAlignment = False
        Me.tableCell25.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell25.Weight = 0.14767625082117966R
        '
        'tableCell26
        '
        Me.tableCell26.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.Descuentos", "{0:#,###.#0}")})
        Me.tableCell26.Dpi = 100.0!
        Me.tableCell26.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell26.FormattingRules.Add(Me.descuentocero)
        Me.tableCell26.Multiline = True
        Me.tableCell26.Name = "tableCell26"
        Me.tableCell26.StylePriority.UseFont = False
        Me.tableCell26.StylePriority.UseTextAlignment = False
        Me.tableCell26.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell26.Weight = 0.14249002965414653R
        '
        'descuentocero
        '
        Me.descuentocero.Condition = "[Cabeceras.Descuentos] == 0"
        Me.descuentocero.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.descuentocero.Name = "descuentocero"
        '
        'tableCell27
        '
        Me.tableCell27.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.BaseIrpf", "{0:#,###.#0}")})
        Me.tableCell27.Dpi = 100.0!
        Me.tableCell27.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell27.FormattingRules.Add(Me.baseirpf0)
        Me.tableCell27.Multiline = True
        Me.tableCell27.Name = "tableCell27"
        Me.tableCell27.StylePriority.UseFont = False
        Me.tableCell27.StylePriority.UseTextAlignment = False
        Me.tableCell27.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell27.Weight = 0.11915823591540989R
        '
        'baseirpf0
        '
        Me.baseirpf0.Condition = "[Cabeceras.BaseIrpf] == 0"
        Me.baseirpf0.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.baseirpf0.Name = "baseirpf0"
        '
        'tableCell21
        '
        Me.tableCell21.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.Irpf", "{0:#,###.#0}")})
        Me.tableCell21.Dpi = 100.0!
        Me.tableCell21.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell21.FormattingRules.Add(Me.baseirpf0)
        Me.tableCell21.Name = "tableCell21"
        Me.tableCell21.StylePriority.UseFont = False
        Me.tableCell21.StylePriority.UseTextAlignment = False
        Me.tableCell21.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell21.Weight = 0.13177777368986138R
        '
        'tableCell116
        '
        Me.tableCell116.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.Asistencias")})
        Me.tableCell116.Dpi = 100.0!
        Me.tableCell116.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 5.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.tableCell116.Name = "tableCell116"
        Me.tableCell116.StylePriority.UseFont = False
        Me.tableCell116.StylePriority.UseTextAlignment = False
        Me.tableCell116.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.tableCell116.Weight = 0.39458794220359095R
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.line1, Me.table2})
        Me.GroupFooter1.Dpi = 100.0!
        Me.GroupFooter1.HeightF = 23.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'line1
        '
        Me.line1.Dpi = 100.0!
        Me.line1.LocationFloat = New DevExpress.Utils.PointFloat(349.368!, 1.170412!)
        Me.line1.Name = "line1"
        Me.line1.SizeF = New System.Drawing.SizeF(584.621!, 1.968504!)
        '
        'table2
        '
        Me.table2.BackColor = System.Drawing.Color.Transparent
        Me.table2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.table2.Dpi = 100.0!
        Me.table2.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.table2.LocationFloat = New DevExpress.Utils.PointFloat(350.4884!, 5.266854!)
        Me.table2.Name = "table2"
        Me.table2.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.tableRow2})
        Me.table2.SizeF = New System.Drawing.SizeF(580.3043!, 12.33753!)
        Me.table2.StylePriority.UseBackColor = False
        Me.table2.StylePriority.UseBorders = False
        Me.table2.StylePriority.UseFont = False
        Me.table2.StylePriority.UseTextAlignment = False
        Me.table2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'tableRow2
        '
        Me.tableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.tableCell7, Me.tableCell29, Me.tableCell11, Me.tableCell12, Me.tableCell13, Me.tableCell14, Me.tableCell15, Me.tableCell16, Me.tableCell20, Me.tableCell28})
        Me.tableRow2.Dpi = 100.0!
        Me.tableRow2.Name = "tableRow2"
        Me.tableRow2.Weight = 1.0R
        '
        'tableCell7
        '
        Me.tableCell7.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.EstanciaYManutencion")})
        Me.tableCell7.Dpi = 100.0!
        Me.tableCell7.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell7.Name = "tableCell7"
        Me.tableCell7.StylePriority.UseFont = False
        Me.tableCell7.StylePriority.UseTextAlignment = False
        XrSummary6.FormatString = "{0:#,###.#0}"
        XrSummary6.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.tableCell7.Summary = XrSummary6
        Me.tableCell7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell7.Weight = 0.15506003614085057R
        '
        'tableCell29
        '
        Me.tableCell29.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.Kilometros")})
        Me.tableCell29.Dpi = 100.0!
        Me.tableCell29.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell29.Name = "tableCell29"
        Me.tableCell29.StylePriority.UseFont = False
        Me.tableCell29.StylePriority.UseTextAlignment = False
        XrSummary7.FormatString = "{0:#,###.#0}"
        XrSummary7.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.tableCell29.Summary = XrSummary7
        Me.tableCell29.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell29.Weight = 0.13829599120473046R
        '
        'tableCell11
        '
        Me.tableCell11.CanGrow = False
        Me.tableCell11.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.VariosNoCotizable")})
        Me.tableCell11.Dpi = 100.0!
        Me.tableCell11.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell11.FormattingRules.Add(Me.TOTALNOCOTIZABLECERO)
        Me.tableCell11.Name = "tableCell11"
        Me.tableCell11.StylePriority.UseFont = False
        Me.tableCell11.StylePriority.UseTextAlignment = False
        XrSummary8.FormatString = "{0:#,###.#0}"
        XrSummary8.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.tableCell11.Summary = XrSummary8
        Me.tableCell11.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell11.Weight = 0.13829599120473046R
        Me.tableCell11.WordWrap = False
        '
        'tableCell13
        '
        Me.tableCell13.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.DietasEspeciales")})
        Me.tableCell13.Dpi = 100.0!
        Me.tableCell13.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell13.FormattingRules.Add(Me.TOTALDIETASESPECIALESCERO)
        Me.tableCell13.Multiline = True
        Me.tableCell13.Name = "tableCell13"
        Me.tableCell13.StylePriority.UseFont = False
        Me.tableCell13.StylePriority.UseTextAlignment = False
        XrSummary9.FormatString = "{0:#,###.#0}"
        XrSummary9.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.tableCell13.Summary = XrSummary9
        Me.tableCell13.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell13.Weight = 0.15767554893710262R
        '
        'TOTALDIETASESPECIALESCERO
        '
        Me.TOTALDIETASESPECIALESCERO.Condition = "Sum([Cabeceras.DietasEspeciales]) ==  0"
        Me.TOTALDIETASESPECIALESCERO.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.TOTALDIETASESPECIALESCERO.Name = "TOTALDIETASESPECIALESCERO"
        '
        'tableCell15
        '
        Me.tableCell15.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.Descuentos")})
        Me.tableCell15.Dpi = 100.0!
        Me.tableCell15.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell15.FormattingRules.Add(Me.totaldescuentoscero)
        Me.tableCell15.Multiline = True
        Me.tableCell15.Name = "tableCell15"
        Me.tableCell15.StylePriority.UseFont = False
        Me.tableCell15.StylePriority.UseTextAlignment = False
        XrSummary2.FormatString = "{0:#,###.#0}"
        XrSummary2.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.tableCell15.Summary = XrSummary2
        Me.tableCell15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell15.Weight = 0.14249002965414653R
        '
        'totaldescuentoscero
        '
        Me.totaldescuentoscero.Condition = "Sum([Cabeceras.Descuentos]) == 0"
        Me.totaldescuentoscero.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.totaldescuentoscero.Name = "totaldescuentoscero"
        '
        'tableCell16
        '
        Me.tableCell16.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.BaseIrpf")})
        Me.tableCell16.Dpi = 100.0!
        Me.tableCell16.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell16.FormattingRules.Add(Me.totalbaseirpfcero)
        Me.tableCell16.Multiline = True
        Me.tableCell16.Name = "tableCell16"
        Me.tableCell16.StylePriority.UseFont = False
        Me.tableCell16.StylePriority.UseTextAlignment = False
        XrSummary3.FormatString = "{0:#,###.#0}"
        XrSummary3.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.tableCell16.Summary = XrSummary3
        Me.tableCell16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell16.Weight = 0.11915823591540989R
        '
        'totalbaseirpfcero
        '
        Me.totalbaseirpfcero.Condition = "Sum([Cabeceras.BaseIrpf]) == 0"
        Me.totalbaseirpfcero.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.totalbaseirpfcero.Name = "totalbaseirpfcero"
        '
        'tableCell20
        '
        Me.tableCell20.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Cabeceras.Irpf")})
        Me.tableCell20.Dpi = 100.0!
        Me.tableCell20.Font = New DevExpress.Drawing.DXFont("Arial", 6.0!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.tableCell20.FormattingRules.Add(Me.totalbaseirpfcero)
        Me.tableCell20.Name = "tableCell20"
        Me.tableCell20.StylePriority.UseFont = False
        Me.tableCell20.StylePriority.UseTextAlignment = False
        XrSummary10.FormatString = "{0:#,###.#0}"
        XrSummary10.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.tableCell20.Summary = XrSummary10
        Me.tableCell20.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.tableCell20.Weight = 0.13177804648093688R
        '
        'objectDataSource2
        '
        Me.objectDataSource2.DataSource = GetType(ResumenLiquidacion)
        Me.objectDataSource2.Name = "objectDataSource2"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label19, Me.XrLabel2, Me.table1, Me.pictureBox1, Me.pageInfo2, Me.pageInfo1})
        Me.GroupHeader2.Dpi = 100.0!
        Me.GroupHeader2.HeightF = 80.0!
        Me.GroupHeader2.Name = "GroupHeader2"
        Me.GroupHeader2.RepeatEveryPage = True
        '
        'label19
        '
        Me.label19.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "Descripcion")})
        Me.label19.Dpi = 100.0!
        Me.label19.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.label19.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 33.85499!)
        Me.label19.Name = "label19"
        Me.label19.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label19.SizeF = New System.Drawing.SizeF(1090.553!, 23.0!)
        Me.label19.StylePriority.UseFont = False
        Me.label19.StylePriority.UseTextAlignment = False
        Me.label19.Text = "label19"
        Me.label19.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrLabel2
        '
        Me.XrLabel2.Dpi = 100.0!
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(2.469889!, 15.41665!)
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(1086.924!, 18.0!)
        Me.XrLabel2.StyleName = "DataField"
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.StylePriority.UseTextAlignment = False
        Me.XrLabel2.Text = "PERCEPCIONES por DIETAS "
        Me.XrLabel2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'table1
        '
        Me.table1.BackColor = System.Drawing.Color.Gainsboro
        Me.table1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.table1.Dpi = 100.0!
        Me.table1.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 6.0!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.table1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 56.855!)
        Me.table1.Name = "table1"
        Me.table1.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.tableRow1})
        Me.table1.SizeF = New System.Drawing.SizeF(1091.339!, 18.63518!)
        Me.table1.StylePriority.UseBackColor = False
        Me.table1.StylePriority.UseBorders = False
        Me.table1.StylePriority.UseFont = False
        '
        'pictureBox1
        '
        Me.pictureBox1.Dpi = 100.0!
        Me.pictureBox1.Image = CType(resources.GetObject("pictureBox1.Image"), System.Drawing.Image)
        Me.pictureBox1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.41667!)
        Me.pictureBox1.Name = "pictureBox1"
        Me.pictureBox1.SizeF = New System.Drawing.SizeF(139.2622!, 36.80643!)
        Me.pictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'pageInfo2
        '
        Me.pageInfo2.Dpi = 100.0!
        Me.pageInfo2.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 8.0!)
        Me.pageInfo2.Format = "{0:dd/MM/yyyy HH:mm}"
        Me.pageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(899.9123!, 10.41667!)
        Me.pageInfo2.Name = "pageInfo2"
        Me.pageInfo2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.pageInfo2.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.pageInfo2.SizeF = New System.Drawing.SizeF(115.625!, 17.99997!)
        Me.pageInfo2.StylePriority.UseFont = False
        Me.pageInfo2.StylePriority.UseTextAlignment = False
        Me.pageInfo2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        '
        'silacabeseraestavacia
        '
        Me.silacabeseraestavacia.Condition = "[Descripcion] == 'RESUMEN DE TODOS'"
        Me.silacabeseraestavacia.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.silacabeseraestavacia.Name = "silacabeseraestavacia"
        '
        'Detail
        '
        Me.Detail.Dpi = 100.0!
        Me.Detail.HeightF = 0.0!
        Me.Detail.KeepTogether = True
        Me.Detail.KeepTogetherWithDetailReports = True
        Me.Detail.Name = "Detail"
        Me.Detail.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.Detail.PageBreak = DevExpress.XtraReports.UI.PageBreak.BeforeBand
        Me.Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'formattingRule2
        '
        Me.formattingRule2.Condition = "[Cabeceras.Kilometros] == 0"
        Me.formattingRule2.Formatting.Visible = DevExpress.Utils.DefaultBoolean.False
        Me.formattingRule2.Name = "formattingRule2"
        '
        'DataField
        '
        Me.DataField.BackColor = System.Drawing.Color.Transparent
        Me.DataField.BorderColor = System.Drawing.Color.Black
        Me.DataField.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.DataField.BorderWidth = 1.0!
        Me.DataField.Font = New DevExpress.Drawing.DXFont("Times New Roman", 10.0!)
        Me.DataField.ForeColor = System.Drawing.Color.Black
        Me.DataField.Name = "DataField"
        Me.DataField.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        '
        'formattingRule1
        '
        Me.formattingRule1.Name = "formattingRule1"
        '
        'label4
        '
        Me.label4.Dpi = 100.0!
        Me.label4.Font = New DevExpress.Drawing.DXFont("Arial", 8.25!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.label4.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.label4.Multiline = True
        Me.label4.Name = "label4"
        Me.label4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label4.SizeF = New System.Drawing.SizeF(357.7023!, 32.87786!)
        Me.label4.StylePriority.UseFont = False
        Me.label4.Text = "Vto.Bno. POR LA INTERVENCIÓN" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "EL JEFE DE NEGOCIADO DE SEGUIMIENTO PRESUPUESTARIO"
        '
        'PageInfo
        '
        Me.PageInfo.BackColor = System.Drawing.Color.Transparent
        Me.PageInfo.BorderColor = System.Drawing.Color.Black
        Me.PageInfo.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.PageInfo.BorderWidth = 1.0!
        Me.PageInfo.Font = New DevExpress.Drawing.DXFont("Times New Roman", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.PageInfo.ForeColor = System.Drawing.Color.Black
        Me.PageInfo.Name = "PageInfo"
        '
        'FieldCaption
        '
        Me.FieldCaption.BackColor = System.Drawing.Color.Transparent
        Me.FieldCaption.BorderColor = System.Drawing.Color.Black
        Me.FieldCaption.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.FieldCaption.BorderWidth = 1.0!
        Me.FieldCaption.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.FieldCaption.ForeColor = System.Drawing.Color.Maroon
        Me.FieldCaption.Name = "FieldCaption"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.label4, Me.label5, Me.label6})
        Me.ReportFooter.Dpi = 100.0!
        Me.ReportFooter.HeightF = 66.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'label5
        '
        Me.label5.Dpi = 100.0!
        Me.label5.Font = New DevExpress.Drawing.DXFont("Arial", 8.25!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.label5.LocationFloat = New DevExpress.Utils.PointFloat(357.7024!, 0.0!)
        Me.label5.Multiline = True
        Me.label5.Name = "label5"
        Me.label5.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label5.SizeF = New System.Drawing.SizeF(375.9339!, 32.87786!)
        Me.label5.StylePriority.UseFont = False
        Me.label5.StylePriority.UseTextAlignment = False
        Me.label5.Text = "LA JEFA de SERVICIO DE GESTION ECONOMICA"
        Me.label5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'label6
        '
        Me.label6.Dpi = 100.0!
        Me.label6.Font = New DevExpress.Drawing.DXFont("Arial", 8.25!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.label6.LocationFloat = New DevExpress.Utils.PointFloat(733.6362!, 0.0!)
        Me.label6.Multiline = True
        Me.label6.Name = "label6"
        Me.label6.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.label6.SizeF = New System.Drawing.SizeF(357.7023!, 32.87786!)
        Me.label6.StylePriority.UseFont = False
        Me.label6.StylePriority.UseTextAlignment = False
        Me.label6.Text = "LA JEFA de SERVICIO DE GESTION ECONOMICA"
        Me.label6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'BottomMargin
        '
        Me.BottomMargin.Dpi = 100.0!
        Me.BottomMargin.HeightF = 39.0!
        Me.BottomMargin.Name = "BottomMargin"
        Me.BottomMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.BottomMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'xrResumenNomina
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail, Me.TopMargin, Me.BottomMargin, Me.DetailReport, Me.ReportFooter})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.objectDataSource2})
        Me.DataSource = Me.objectDataSource2
        Me.DisplayName = "RESUMEN JUSTIFICATIVO DE LIQUIDACION"
        Me.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 8.25!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(0, Byte))})
        Me.FormattingRuleSheet.AddRange(New DevExpress.XtraReports.UI.FormattingRule() {Me.silacabeseraestavacia, Me.estaciaymanutencionvacia, Me.kilometrocero, Me.variosnocotcero, Me.peajecero, Me.dietasespecialescero, Me.totaldevengadocero, Me.descuentocero, Me.baseirpf0, Me.totalliquidocero, Me.TOTALNOCOTIZABLECERO, Me.formattingRule1, Me.TOTALDIETASESPECIALESCERO, Me.totaldescuentoscero, Me.totalbaseirpfcero, Me.formattingRule2})
        Me.Landscape = True
        Me.Margins = New DevExpress.Drawing.DXMargins(39.0!, 39.0!, 29.0!, 39.0!)
        Me.PageHeight = 827
        Me.PageWidth = 1169
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        Me.SnapGridSize = 9.84252!
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.Title, Me.FieldCaption, Me.PageInfo, Me.DataField})
        Me.Tag = "RESUMEN JUSTIFICATIVO DE LIQUIDACION"
        Me.Version = "16.1"
        CType(Me.table3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.table2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.objectDataSource2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.table1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents tableCell17 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents totaldevengadocero As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell12 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell115 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents totalliquidocero As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents Title As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents tableCell28 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TOTALNOCOTIZABLECERO As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell14 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents tableCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell8 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell9 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell100 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell101 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell102 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell104 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell103 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents pageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents DetailReport As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail1 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents DetailReport1 As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents Detail2 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents table3 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents tableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents tableCell18 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell19 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents estaciaymanutencionvacia As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents kilometrocero As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell22 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents variosnocotcero As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell23 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents peajecero As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell24 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents dietasespecialescero As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell25 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell26 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents descuentocero As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell27 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents baseirpf0 As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell21 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell116 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents GroupFooter1 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents line1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents table2 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents tableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents tableCell7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell29 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell11 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents tableCell13 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TOTALDIETASESPECIALESCERO As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell15 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents totaldescuentoscero As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell16 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents totalbaseirpfcero As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents tableCell20 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents objectDataSource2 As DevExpress.DataAccess.ObjectBinding.ObjectDataSource
    Friend WithEvents GroupHeader2 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents label19 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents table1 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents pictureBox1 As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents pageInfo2 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents silacabeseraestavacia As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents formattingRule2 As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents DataField As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents formattingRule1 As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents label4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PageInfo As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents FieldCaption As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents label5 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents label6 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
End Class
