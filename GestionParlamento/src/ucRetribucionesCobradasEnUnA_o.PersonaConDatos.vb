' Declares a data class nested inside this partial user control. Each instance holds one person's
' identifying text, several pay amounts, a total, hours worked and a display color. The class has
' no logic, so nothing here computes or checks any of these values.
Imports System.Windows.Controls
Imports zendaVex
Imports DevExpress.Xpf.Grid
Imports ListadosParlamento
Imports DevExpress.Xpo.DB
Imports DevExpress.Mvvm.Native
Imports DevExpress.Data.Filtering
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Editors.Validation
Imports DevExpress.Pdf.Native.BouncyCastle.Utilities
Imports System.Drawing

Partial Public Class ucRetribucionesCobradasEnUnAño
    Inherits System.Windows.Controls.UserControl
    Implements IApLineas

#Region "Declaraciones"


#End Region

#Region "Clases"
    ''' <summary>
    ''' Plain mutable property bag with the implicit parameterless constructor. Instances can be
    ''' built with object initializers, and any property can be set on its own.
    ''' </summary>
    Public Class PersonaConDatos
        Public Property idpersona As Integer
        Public Property nif As String
        Public Property ApellidosNombre As String
        Public Property TipoPersona As String
        Public Property Grupo As String
        Public Property Sexo As String
        Public Property Sueldo As Double
        Public Property Antiguedad As Double
        Public Property PagasExtra As Double
        Public Property ComDes As Double
        Public Property ComCar As Double
        Public Property ComEsp As Double
        Public Property Productividad As Double
        Public Property FondoSocial As Double
        Public Property Otros As Double
        ''' <summary>
        ''' Stored separately from the individual amounts. No code here keeps it equal to their sum,
        ''' so whoever fills the object must set it.
        ''' </summary>
        Public Property TotalRetribuciones As Double
        Public Property HorasTrabajadas As Integer
        ''' <summary>
        ''' System.Drawing.Color is a structure, so an unset value is Color.Empty rather than
        ''' Nothing.
        ''' </summary>
        Public Property Color As System.Drawing.Color

    End Class
#End Region

End Class
