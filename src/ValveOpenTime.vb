' Lets a property grid edit three string values as one object, shown as a single comma-joined line
' that expands into three child rows. The outer converter turns the object into that line and
' parses a typed line back into a new instance. The nested converter limits each of the three
' values to a fixed dropdown list. Each setter raises ValueChanged, so owners can react to edits
' made in the grid.
Imports System.ComponentModel
''' <summary>
''' PropertyGridに表示させる3個の値を持つクラスのTypeConverter
''' </summary>

Public Class CustomClassConverter
    Inherits ExpandableObjectConverter

    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        If destinationType Is GetType(ValveOpenTime) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    ''' <summary>
    ''' This converter inherits from ExpandableObjectConverter, which gives the grid its expand
    ''' arrow while this method supplies the one-line summary text.
    ''' </summary>
    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If destinationType Is GetType(String) And TypeOf value Is ValveOpenTime Then
            Dim withClass As ValveOpenTime = CType(value, ValveOpenTime)

            ' Joins the three values in order, for example "20,30,45". This is the same form that
            ' ConvertFrom splits back apart.
            Return (withClass.GAS1 & "," & withClass.GAS2 & "," & withClass.GAS3)
        End If

        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        If sourceType Is GetType(String) Then
            Return True
        End If

        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        If TypeOf value Is String Then
            Dim StrValue As String = value.ToString()

            ' The limit of 3 keeps any further commas in the last part, so "20,30,45,60" gives
            ' "20", "30" and "45,60".
            Dim mfr As String() = StrValue.Split(New Char() {","c}, 3)
            ' A new instance is returned rather than the existing one being changed, so the grid
            ' assigns it back through the owning property.
            Dim NewValveOpenTime As New ValveOpenTime
            NewValveOpenTime.GAS1 = mfr(0)
            NewValveOpenTime.GAS2 = mfr(1)
            NewValveOpenTime.GAS3 = mfr(2)

            Return NewValveOpenTime
        End If

        Return MyBase.ConvertFrom(context, culture, value)
    End Function

End Class


''' <summary>
''' Binding the converter here makes every property of this type display and parse through
''' CustomClassConverter.
''' </summary>
<TypeConverter(GetType(CustomClassConverter))> _
Public Class ValveOpenTime

    Protected m_GAS1 As String
    <TypeConverter(GetType(TimeConverter))> _
    Public Property GAS1() As String
        Get
            Return m_GAS1
        End Get
        Set(ByVal Value As String)
            m_GAS1 = Value
            ' Raised on every assignment, even when the value is unchanged, and also once per part
            ' when ConvertFrom fills a new instance.
            RaiseEvent ValueChanged()
        End Set
    End Property

    Protected m_GAS2 As String
    <TypeConverter(GetType(TimeConverter))> _
    Public Property GAS2() As String
        Get
            Return m_GAS2
        End Get
        Set(ByVal Value As String)
            m_GAS2 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    Protected m_GAS3 As String
    <TypeConverter(GetType(TimeConverter))> _
    Public Property GAS3() As String
        Get
            Return m_GAS3
        End Get
        Set(ByVal Value As String)
            m_GAS3 = Value
            RaiseEvent ValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' 本体のTime型プロパティのTypeConverter拡張
    ''' </summary>
    Private Class TimeConverter
        Inherits StringConverter

        ''' <summary>
        ''' Returning True here makes the grid show a dropdown for each value.
        ''' </summary>
        Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

            ' Each branch supplies a different set of time choices as strings; only the last set
            ' offers "Auto".
            Dim conditions As String()
            If InStr("SDM-3R", "SDM-GX") Then
                conditions = New String() {"20", "30", "45", "60", "90", "120"}

            ElseIf InStr("SDM-3R", "SDM-3R") Then
                conditions = New String() {"20", "25", "30", "45", "60", "90", "120"}

            Else
                conditions = New String() {"30", "45", "60", "90", "120", "Auto"}

            End If

            Return (New StandardValuesCollection(conditions))
        End Function

        ''' <summary>
        ''' Returning True limits entries to the listed values, so free text typed into a value is
        ''' not accepted.
        ''' </summary>
        Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
    End Class

    


    ''' <summary>
    ''' The event carries no arguments, so handlers must read GAS1 to GAS3 themselves to see what
    ''' changed.
    ''' </summary>
    Public Event ValueChanged()




End Class
