Imports System.IO.Ports

Partial Public Class frmDevice3R
	Inherits System.Windows.Forms.Form
#Region "************************************* OBJECTS DECLARATION *******************************************"
	''' <summary>
	''' VB bounds are inclusive, so this holds 5 x 31 entries, indices 0 to 4 and 0 to 30.
	''' </summary>
	Dim LIData(4, 30) As GX3R.LIType
    ''' <summary>
    ''' Declared with upper bound 30, so it has 31 slots, indexed 0 to 30.
    ''' </summary>
    Dim LP_IsobutaneNo(30) As Integer
    '******************************************************************************************************************/
    Dim m_IsModify As Boolean = False
    Dim m_IsModifyComment As Boolean = False
    Dim m_DoNotExec As Boolean = False

    Dim m_DoneFormLoad As Boolean = False
    Friend Property PasswordType() As mdlCalibrationStation.enumPasswordTypes
        Get
            Return m_PasswordType
        End Get
        Set(ByVal Value As mdlCalibrationStation.enumPasswordTypes)
            m_PasswordType = Value
        End Set
    End Property
#End Region

#Region "************************************** INITIALIZATION & CLEANUP FORM *******************************************"
	''' <summary>
	''' Sets m_ID only after InitializeComponent has built the controls.
	''' </summary>
	Public Sub New(ByVal id As Integer)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		m_ID = id
	End Sub

	''' <summary>
	''' The parameterless overload leaves m_ID at its default value.
	''' </summary>
	Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		' Owned components are released only on an explicit Dispose, not when called from the
		' finalizer.
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		' The base form must always run its own cleanup, whichever path reached here.
		MyBase.Dispose(disposing)
	End Sub

#End Region

End Class
