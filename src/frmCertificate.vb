' A Windows Forms designer partial class that declares the controls of a calibration certificate
' form and handles its construction and disposal. Text boxes are grouped by gas number one to
' five: zero readings before, after, applied and as a result; span results; a first, second and
' third reading; and an alarm value. Further boxes hold model, manufacturer, serial, user,
' station, buzzer and overall result, plus two private fields for a date and an integer type code.
' The constructor runs InitializeComponent, and Dispose releases the component container before
' the base form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmCertificate
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The text boxes are declared WithEvents so that Handles clauses can bind to their events.
    ''' Assigning a new control to one of these fields detaches the handlers from the old control
    ''' and attaches them to the new one. Each field is Nothing until InitializeComponent creates
    ''' and assigns it.
    ''' </summary>
    Friend WithEvents txtGas2Before As System.Windows.Forms.TextBox
    Friend WithEvents txtGas5After As System.Windows.Forms.TextBox
    Friend WithEvents txtGas4After As System.Windows.Forms.TextBox
    Friend WithEvents txtGas3After As System.Windows.Forms.TextBox
    Friend WithEvents txtGas2After As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1After As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1Before As System.Windows.Forms.TextBox
    ''' <summary>
    ''' These hold one span result per gas, numbered one to five like the rest of the per-gas
    ''' controls.
    ''' </summary>
    Friend WithEvents txtGas5span_result As System.Windows.Forms.TextBox
    Friend WithEvents txtGas4span_result As System.Windows.Forms.TextBox
    Friend WithEvents txtGas3span_result As System.Windows.Forms.TextBox
    Friend WithEvents txtGas2span_result As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1span_result As System.Windows.Forms.TextBox
    ''' <summary>
    ''' The zero boxes that have no gas number sit beside the numbered per-gas zero boxes below.
    ''' Each per-gas zero has before, apply, after and result variants.
    ''' </summary>
    Friend WithEvents txtzero_result As System.Windows.Forms.TextBox
    Friend WithEvents txtzero_after As System.Windows.Forms.TextBox
    Friend WithEvents txtzero_before As System.Windows.Forms.TextBox
    Friend WithEvents txtzero_apply As System.Windows.Forms.TextBox
    Friend WithEvents txtGASzero As System.Windows.Forms.TextBox
    Friend WithEvents txtGas5Zero As System.Windows.Forms.TextBox
    Friend WithEvents txtGas4Zero As System.Windows.Forms.TextBox
    Friend WithEvents txtGas3Zero As System.Windows.Forms.TextBox
    Friend WithEvents txtGas2Zero As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1Zero As System.Windows.Forms.TextBox
    Friend WithEvents txtbuzzer_val As System.Windows.Forms.TextBox
    Friend WithEvents txtGas5Zero_apply As System.Windows.Forms.TextBox
    Friend WithEvents txtGas4Zero_apply As System.Windows.Forms.TextBox
    Friend WithEvents txtGas3Zero_apply As System.Windows.Forms.TextBox
    Friend WithEvents txtGas2Zero_apply As System.Windows.Forms.TextBox
    Friend WithEvents txtGas5Zero_before As System.Windows.Forms.TextBox
    Friend WithEvents txtGas4Zero_before As System.Windows.Forms.TextBox
    Friend WithEvents txtGas3Zero_before As System.Windows.Forms.TextBox
    Friend WithEvents txtGas2Zero_before As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1Zero_before As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1Zero_apply As System.Windows.Forms.TextBox
    Friend WithEvents txtGas5Zero_after As System.Windows.Forms.TextBox
    Friend WithEvents txtGas4Zero_after As System.Windows.Forms.TextBox
    Friend WithEvents txtGas3Zero_after As System.Windows.Forms.TextBox
    Friend WithEvents txtGas2Zero_after As System.Windows.Forms.TextBox
    Friend WithEvents txtGas5Zero_result As System.Windows.Forms.TextBox
    Friend WithEvents txtGas4Zero_result As System.Windows.Forms.TextBox
    Friend WithEvents txtGas3Zero_result As System.Windows.Forms.TextBox
    Friend WithEvents txtGas2Zero_result As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1Zero_result As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1Zero_after As System.Windows.Forms.TextBox
    ''' <summary>
    ''' These form a grid indexed by gas number one to five and by reading order (1st, 2nd, 3rd).
    ''' txt1st, txt2nd and txt3rd are the boxes without a gas number for each reading order.
    ''' </summary>
    Friend WithEvents txtGas5_1st As System.Windows.Forms.TextBox
    Friend WithEvents txtGas4_1st As System.Windows.Forms.TextBox
    Friend WithEvents txtGas3_1st As System.Windows.Forms.TextBox
    Friend WithEvents txtGas2_1st As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1_1st As System.Windows.Forms.TextBox
    Friend WithEvents txt1st As System.Windows.Forms.TextBox
    Friend WithEvents txtGas2_2nd As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1_3rd As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1_2nd As System.Windows.Forms.TextBox
    Friend WithEvents txt3rd As System.Windows.Forms.TextBox
    Friend WithEvents txt2nd As System.Windows.Forms.TextBox
    Friend WithEvents txtGas5_2nd As System.Windows.Forms.TextBox
    Friend WithEvents txtGas4_2nd As System.Windows.Forms.TextBox
    Friend WithEvents txtGas3_2nd As System.Windows.Forms.TextBox
    Friend WithEvents txtGas5_3rd As System.Windows.Forms.TextBox
    Friend WithEvents txtGas4_3rd As System.Windows.Forms.TextBox
    Friend WithEvents txtGas3_3rd As System.Windows.Forms.TextBox
    Friend WithEvents txtGas2_3rd As System.Windows.Forms.TextBox
    ''' <summary>
    ''' These hold one alarm value per gas. txtGASalarm and txtAlarm carry no gas number.
    ''' </summary>
    Friend WithEvents txtGas5alarm As System.Windows.Forms.TextBox
    Friend WithEvents txtGas4alarm As System.Windows.Forms.TextBox
    Friend WithEvents txtGas3alarm As System.Windows.Forms.TextBox
    Friend WithEvents txtGas2alarm As System.Windows.Forms.TextBox
    Friend WithEvents txtGas1alarm As System.Windows.Forms.TextBox
    Friend WithEvents txtGASalarm As System.Windows.Forms.TextBox
    Friend WithEvents txtAlarm As System.Windows.Forms.TextBox
    Friend WithEvents txtOverallResult_val As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Model, manufacturer, serial, user and station each have two boxes, a plain one and one
    ''' suffixed _val.
    ''' </summary>
    Friend WithEvents txtModel As System.Windows.Forms.TextBox
    Friend WithEvents txtManufacturer As System.Windows.Forms.TextBox
    Friend WithEvents txtSerial As System.Windows.Forms.TextBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents txtStation As System.Windows.Forms.TextBox
    Friend WithEvents txtUser_val As System.Windows.Forms.TextBox
    Friend WithEvents txtStation_val As System.Windows.Forms.TextBox
    Friend WithEvents txtModel_val As System.Windows.Forms.TextBox
    Friend WithEvents txtManufacturer_val As System.Windows.Forms.TextBox
    Friend WithEvents txtSerial_val As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Holds Date.MinValue until the code assigns it, because a Date field starts at its default
    ''' value.
    ''' </summary>
    Private m_CalDate As Date
    ''' <summary>
    ''' Starts at 0 until the code assigns it, like any Integer field.
    ''' </summary>
    Private m_fromType As Integer

    ''' <summary>
    ''' InitializeComponent must run before any control field is used. Until it does, every
    ''' WithEvents field is Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes MyBase.Dispose run even if disposing the container throws, so the
        ' form's own handle and resources are still released.
        Try
            ' When disposing is False the call comes from finalization, and the managed container
            ' is left alone. components is Nothing when the designer created no container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Form disposes its child controls and window handle. It runs last so that
            ' the container is released first.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
