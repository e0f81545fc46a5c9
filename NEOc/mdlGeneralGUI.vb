' Collects GUI-wide helpers: saving the language and date-format choices to the executable's
' config file and then notifying clsNEOcGUI, turning booleans into localized yes/no text and back,
' and checking multicast IPv4 text. It also pairs a type converter and a drop-down editor with
' MinMaxAttribute, so a numeric property shown in a property grid is parsed, clamped and edited
' within the attribute's bounds. The converter and the editor both read the attribute from the
' context's PropertyDescriptor. Each ends by converting the result back to the property's own type
' with Convert.ChangeType.
Option Explicit On
Imports System.Configuration
Imports NEOcDataModel.NEOcDataModel
Imports NEOcDataModel.DeviceManagement
Imports NEOc.FrontierEnums


Module mdlGeneralGUI
    Public Const PRE_CH As String = "ch"
    Public Const PRE_ZN As String = "zn"

    Public defaultFontFamily As String = "Century Gothic"

    Public Sub pAddEquipment(type As String, newEquipment As IEquipment)

    End Sub

    Public Sub pRemoveEquipment(equipment As IEquipment)

    End Sub

    Public Sub pChangeGUILanguage(culture As String)
        ' This opens the config of the running executable, not a per-user file, and the Language
        ' key must already exist in appSettings. RefreshSection drops the cached section, so later
        ' AppSettings reads see the saved value. The event is raised only after that, so its
        ' handlers read the new culture.
        Dim appconfig As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        appconfig.AppSettings.Settings.Item("Language").Value = culture
        appconfig.Save(ConfigurationSaveMode.Full)
        ConfigurationManager.RefreshSection("appSettings")

        clsNEOcGUI.raiseChangeLanguage()
    End Sub

    ''' <summary>
    ''' Follows the same save, refresh and notify order as pChangeGUILanguage, but for the
    ''' DateFormat key.
    ''' </summary>
    Public Sub pChangeGUIDateFormat(df As String)
        Dim appconfig As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        appconfig.AppSettings.Settings.Item("DateFormat").Value = df
        appconfig.Save(ConfigurationSaveMode.Full)
        ConfigurationManager.RefreshSection("appSettings")

        clsNEOcGUI.raiseChangeDateFormat()
    End Sub

    Public Function fsBool2YesNo(b As Boolean) As String
        If b Then Return My.Resources.StringResources.Si Else Return My.Resources.StringResources.No
    End Function

    ''' <summary>
    ''' Both sides are lowercased, so the match ignores case. Any other text, including the No
    ''' resource or an empty string, gives False.
    ''' </summary>
    Public Function fbYesNo2Bool(s As String) As Boolean
        If s.ToLower = My.Resources.StringResources.Si.ToLower Then
            Return True
        Else
            Return False
        End If
    End Function

    '20180605 se agrega validacion dir ip
    Public Function fbCheckValidMulticastIp(ipText As String) As Boolean
        Dim firstOctet As Byte
        Dim oIpAddress As System.Net.IPAddress = Nothing

        If ipText Is Nothing Then Return False
        If ipText.Length < 7 Then Return False
        Dim octets() As String = ipText.Trim.ToUpper.Split(".")
        If octets.Length <> 4 Then
            Return False
        End If
        If Byte.TryParse(octets(0), firstOctet) = False Then
            Return False
        End If
        If firstOctet < 224 Or firstOctet > 239 Then
            Return False
        End If
        If System.Net.IPAddress.TryParse(ipText, oIpAddress) = False Then
            Return False
        Else
            Return True
        End If
    End Function


End Module


''' <summary>
''' Lets a property grid accept typed text for a numeric property and clamp it to that property's
''' MinMaxAttribute.
''' </summary>
Public Class NumericUpDownTypeConverter
    Inherits System.ComponentModel.TypeConverter

    Public Overrides Function CanConvertFrom(context As ComponentModel.ITypeDescriptorContext, sourceType As Type) As Boolean
        Return True
    End Function

    Public Overrides Function ConvertFrom(context As ComponentModel.ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
        Try
            Dim ptext As String
            ' Non-string input is first converted to the property type and then to text, so both
            ' paths go through Decimal.TryParse. Text that does not parse becomes 1 before
            ' clamping; for example, "abc" with MinMax(5, 10) gives 1, which is then raised to 5.
            If Not TypeOf (value) Is String Then
                ptext = Convert.ChangeType(value, context.PropertyDescriptor.
        PropertyType).ToString
            Else
                ptext = TryCast(value, String)
            End If
            Dim pvalue As Decimal
            If Not Decimal.TryParse(ptext, pvalue) Then
                pvalue = 1
            End If
            Dim attr As MinMaxAttribute = context.PropertyDescriptor.Attributes(GetType(MinMaxAttribute))
            If attr IsNot Nothing Then
                pvalue = attr.PutInRange(pvalue)
            End If
            Return Convert.ChangeType(pvalue, context.PropertyDescriptor.PropertyType)
        Catch
            ' Any exception falls back to the base converter, such as one from a missing
            ' PropertyDescriptor or a clamped value that will not fit the property type.
            Return MyBase.ConvertFrom(context, culture, value)
        End Try
    End Function

    Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
        Try
            ' Display text is produced by passing the value through the property type before
            ' calling ToString.
            If destinationType Is GetType(String) Then
                Return Convert.ChangeType(value, context.PropertyDescriptor.
                PropertyType).ToString
            End If
            Return Convert.ChangeType(value, destinationType)
        Catch
        End Try
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class

''' <summary>
''' Holds the inclusive bounds, the step and the decimal places for one property. The setters are
''' private, so these values are fixed once the attribute is constructed.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
Public Class MinMaxAttribute
    Inherits Attribute

    Public Property Min() As Decimal
        Get
            Return m_Min
        End Get
        Private Set(ByVal value As Decimal)
            m_Min = Value
        End Set
    End Property
    Private m_Min As Decimal
    Public Property Max() As Decimal
        Get
            Return m_Max
        End Get
        Private Set(ByVal value As Decimal)
            m_Max = Value
        End Set
    End Property
    Private m_Max As Decimal
    Public Property Increment() As Decimal
        Get
            Return m_Increment
        End Get
        Private Set(ByVal value As Decimal)
            m_Increment = Value
        End Set
    End Property
    Private m_Increment As Decimal
    Public Property DecimalPlaces() As Integer
        Get
            Return m_DecimalPlaces
        End Get
        Private Set(ByVal value As Integer)
            m_DecimalPlaces = Value
        End Set
    End Property
    Private m_DecimalPlaces As Integer

    ''' <summary>
    ''' Gives a range from 0 to max with step 1 and no decimals; for example, MinMax(100) allows 0
    ''' through 100.
    ''' </summary>
    Public Sub New(ByVal max As UShort)
        Me.New(0, max, 1, 0)
    End Sub
    Public Sub New(min As Integer, max As Integer, Optional increment As Integer = 1)
        Me.New(min, max, increment, 0)
    End Sub
    Public Sub New(min As Decimal, max As Decimal, Optional increment As Decimal = 1, Optional decimalPlaces As Integer = 0)
        Me.Min = min
        Me.Max = max
        Me.Increment = increment
        Me.DecimalPlaces = decimalPlaces
    End Sub

    Public Function IsInRange(value As Object) As Boolean
        Dim pvalue As Decimal = Convert.ChangeType(value, GetType(Decimal))
        Return pvalue <= Me.Max AndAlso pvalue >= Me.Min
    End Function
    ''' <summary>
    ''' Clamps the value to the bounds. With Min 0 and Max 100, 150 becomes 100, -3 becomes 0 and 42
    ''' stays 42.
    ''' </summary>
    Public Function PutInRange(value As Object) As Decimal
        Dim pvalue As Decimal = Convert.ChangeType(value, GetType(Decimal))
        If pvalue > Me.Max Then
            pvalue = Me.Max
        ElseIf pvalue < Me.Min Then
            pvalue = Me.Min
        End If
        Return pvalue
    End Function
End Class
Public Class NumericUpDownTypeEditor
    Inherits System.Drawing.Design.UITypeEditor
    Public Overrides Function GetEditStyle(context As ComponentModel.ITypeDescriptorContext) As Drawing.Design.UITypeEditorEditStyle
        If context Is Nothing OrElse context.Instance Is Nothing Then
            Return MyBase.GetEditStyle(context)
        End If
        ' A read-only property gets no drop-down button.
        Return If(context.PropertyDescriptor.IsReadOnly,
            Drawing.Design.UITypeEditorEditStyle.None, Drawing.Design.UITypeEditorEditStyle.DropDown)
    End Function

    Public Overrides Function EditValue(context As ComponentModel.ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
        Try
            If context Is Nothing OrElse context.Instance Is Nothing OrElse provider Is Nothing Then
                Return value
            End If
            Dim editorService As System.Windows.Forms.Design.IWindowsFormsEditorService = provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService))
            If editorService Is Nothing Then
                Return value
            End If
            Dim attr As MinMaxAttribute = context.PropertyDescriptor.Attributes(GetType(MinMaxAttribute))
            If attr IsNot Nothing Then
                ' NumericUpDown throws when Value is set outside Minimum..Maximum, so the value is
                ' clamped first. DropDownControl blocks until the drop-down closes, and only then
                ' does Using dispose the control.
                Using nud As New System.Windows.Forms.NumericUpDown()
                nud.Size = New Size(60, 120)
                nud.Minimum = attr.Min
                nud.Maximum = attr.Max
                nud.Increment = attr.Increment
                nud.DecimalPlaces = attr.DecimalPlaces
                nud.Value = attr.PutInRange(value)
                editorService.DropDownControl(nud)
                context.OnComponentChanged()
                Return Convert.ChangeType(nud.Value, context.PropertyDescriptor.PropertyType)
                End Using
            End If
        Catch
        End Try
        ' The original value comes back unchanged when there is no attribute, no editor service or
        ' any exception.
        Return value
    End Function

End Class
