Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the modal dialogs that a job opens, from a Windows Forms timer that ticks during their
''' modal loop: a message box with OK alone is accepted, one with Yes and No takes the next
''' MsgBoxResult given, an open-file dialog the next path given. A dialog still open at the next
''' tick, or with no answer left, is cancelled. The message boxes' texts are kept in order.
''' </summary>
Public Class Dialogos
    Implements IDisposable

    Public ReadOnly Mensajes As New List(Of String)
    Private ReadOnly Respuestas As Queue(Of Object)
    Private ReadOnly Atendidas As New List(Of Form)
    Private WithEvents Reloj As New Timer With {.Interval = 50}

    Public Sub New(ByVal ParamArray Respuestas() As Object)
        Me.Respuestas = New Queue(Of Object)(Respuestas)
        Reloj.Start()
    End Sub

    Private Shared Function Privado(ByVal Ventana As Form, ByVal Campo As String) As Object
        Return Ventana.GetType.GetField(Campo, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Ventana)
    End Function

    Private Function Siguiente() As Object
        If Respuestas.Count = 0 Then Return Nothing
        Return Respuestas.Dequeue()
    End Function

    Private Sub Reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Reloj.Tick
        Atendidas.RemoveAll(Function(Atendida) Not Atendida.Visible)
        For Each Ventana As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If Not Ventana.Visible OrElse Not {"MessageBoxForm", "DialogForm"}.Contains(Ventana.GetType.Name) Then Continue For
            If Atendidas.Contains(Ventana) Then
                Ventana.DialogResult = DialogResult.Cancel
                Continue For
            End If
            Atendidas.Add(Ventana)
            If Ventana.GetType.Name = "MessageBoxForm" Then
                Mensajes.Add(CStr(Privado(Ventana, "msgbox_text")))
                If CType(Privado(Ventana, "msgbox_buttons"), MessageBoxButtons) = MessageBoxButtons.OK Then
                    Ventana.DialogResult = DialogResult.OK
                Else
                    Dim Respuesta = Siguiente()
                    Ventana.DialogResult = If(TypeOf Respuesta Is MsgBoxResult, CType(Respuesta, DialogResult), DialogResult.Cancel)
                End If
            Else
                Dim Ruta = TryCast(Siguiente(), String)
                If Ruta Is Nothing Then
                    Ventana.DialogResult = DialogResult.Cancel
                Else
                    Dim Controles As New List(Of Control)({Ventana})
                    Dim I As Integer = 0
                    While I < Controles.Count
                        Controles.AddRange(Controles(I).Controls.Cast(Of Control))
                        I += 1
                    End While
                    Controles.OfType(Of ComboBox).First(Function(C) C.GetType Is GetType(ComboBox) AndAlso C.DropDownStyle = ComboBoxStyle.DropDown).Text = Ruta
                    CType(Ventana.AcceptButton, Button).PerformClick()
                End If
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Reloj.Dispose()
    End Sub
End Class

''' <summary>
''' Each test starts from the shipped settings, with empty import and export folders and the
''' window open, and uses it as a user does.
''' </summary>
Public MustInherit Class PruebaVentana
    Implements IDisposable

    Protected Ventana As InterfaceInicio
    Private ReadOnly Cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New()
        IniciarPDConstantes(Application.StartupPath)
        For Each Directorio As IO.DirectoryInfo In {DirectorioImport, DirectorioExport}
            If Directorio.Exists Then Directorio.Delete(True)
            Directorio.Create()
        Next
        Ventana = New InterfaceInicio
        Ventana.Show()
    End Sub

    ''' <summary>Opens the window again as the program starts with a regional decimal comma (es-ES).</summary>
    Protected Sub ComaDecimalRegional()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Ventana.Dispose()
        IniciarPDConstantes(Application.StartupPath)
        Ventana = New InterfaceInicio
        Ventana.Show()
    End Sub

    Protected Function Importar(ByVal Nombre As String, ByVal ParamArray Lineas() As String) As String
        IO.File.WriteAllLines(IO.Path.Combine(DirectorioImport.FullName, Nombre), Lineas)
        Return IO.Path.Combine(DirectorioImport.FullName, Nombre)
    End Function

    Protected Function Exportado(ByVal Nombre As String) As String()
        Return IO.File.ReadAllLines(IO.Path.Combine(DirectorioExport.FullName, Nombre))
    End Function

    ''' <summary>Clicks the window's control of that name, answering its dialogs; returns their texts.</summary>
    Protected Function Pulsar(ByVal Nombre As String, ByVal ParamArray Respuestas() As Object) As List(Of String)
        Using Respondedor As New Dialogos(Respuestas)
            Dim Boton As Object = Ventana.Controls.Find(Nombre, True)(0)
            Boton.PerformClick()
            Return Respondedor.Mensajes
        End Using
    End Function

    Protected Function Convertir(ByVal Formato As TiposFormatos, ByVal ParamArray Respuestas() As Object) As List(Of String)
        CType(Ventana.Controls.Find("ListBoxFormatos", True)(0), ComboBox).SelectedItem = Formato
        Return Pulsar("BotonConvertir", Respuestas)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Ventana.Dispose()
        Threading.Thread.CurrentThread.CurrentCulture = Cultura
    End Sub
End Class
