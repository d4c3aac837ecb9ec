Imports System.Xml.Linq

Namespace Extensions

    ''' <summary>
    ''' Enthält Erweiterungsmethoden für die Verarbeitung von XML-Elementen.
    ''' </summary>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerNonUserCode>
    Public Module XmlExtensions

#Region "String"
        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="String"/>. Im Fall, dass das Attribut fehlt, wird eine <see cref="NullReferenceException"/> ausgelöst.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <returns>Den Wert des Attributes.</returns>
        ''' <exception cref="NullReferenceException">Wird ausgelöst, wenn kein entsprechendes Attribut gefunden wird.</exception>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function GetAttributeString(ByVal Target As XElement, ByVal AttributeName As String) As String
            ' A missing attribute makes Attribute return Nothing, so reading Value throws
            ' NullReferenceException. Every Get method below depends on this.
            Return Target.Attribute(AttributeName).Value
        End Function

        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="String"/>. Im Fall, dass das Attribut fehlt, wird Nothing zurückgegeben.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <returns>Den Wert des Attributes oder Nothing.</returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function TryGetAttributeString(ByVal Target As XElement, ByVal AttributeName As String) As String
            ' Returns Nothing only for a missing attribute. An empty attribute returns an empty
            ' string.
            Dim attrib As XAttribute = Target.Attribute(AttributeName)
            If attrib Is Nothing Then Return Nothing
            Return attrib.Value
        End Function
#End Region

#Region "Guid"
        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="Guid"/>. Im Fall, dass das Attribut fehlt, wird eine <see cref="NullReferenceException"/> ausgelöst.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <returns>Den Wert des Attributes.</returns>
        ''' <exception cref="NullReferenceException">Wird ausgelöst, wenn kein entsprechendes Attribut gefunden wird.</exception>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function GetAttributeGuid(ByVal Target As XElement, ByVal AttributeName As String) As Guid
            ' Guid.Parse throws FormatException for text that is no Guid in any accepted format.
            Return Guid.Parse(Target.GetAttributeString(AttributeName))
        End Function

        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="Guid"/>. Im Fall, dass das Attribut fehlt oder der Wert nicht geparst werden kann, wird Nothing zurückgegeben.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <param name="ThrowOnFormatError">Gibt an, ob bei einem ungültigen Wert eine <see cref="FormatException"/> ausgelöst wird.</param>
        ''' <returns>Den Wert des Attributes oder Nothing.</returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function TryGetAttributeGuid(ByVal Target As XElement, ByVal AttributeName As String, Optional ThrowOnFormatError As Boolean = False) As Guid?
            Dim value As String = Target.TryGetAttributeString(AttributeName)
            ' A missing attribute returns null even when ThrowOnFormatError is True. The flag only
            ' concerns values that are present but unparsable.
            If value Is Nothing Then Return Nothing
            Dim result As Guid
            If Guid.TryParse(value, result) Then Return result
            If ThrowOnFormatError Then Throw New FormatException($"Der Wert '{value}' kann nicht zu Guid geparst werden.")
            ' This yields an empty Guid?, not Guid.Empty.
            Return Nothing
        End Function
#End Region

#Region "Char"
        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="Char"/>. Im Fall, dass das Attribut fehlt, wird eine <see cref="NullReferenceException"/> ausgelöst.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <returns>Den Wert des Attributes.</returns>
        ''' <exception cref="NullReferenceException">Wird ausgelöst, wenn kein entsprechendes Attribut gefunden wird.</exception>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function GetAttributeChar(ByVal Target As XElement, ByVal AttributeName As String) As Char
            ' Single throws InvalidOperationException unless the value has exactly one character,
            ' so empty and longer values fail here.
            Return Target.GetAttributeString(AttributeName).Single
        End Function

        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="Char"/>. Im Fall, dass das Attribut fehlt oder der Wert nicht geparst werden kann, wird Nothing zurückgegeben.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <param name="ThrowOnFormatError">Gibt an, ob bei einem ungültigen Wert eine <see cref="FormatException"/> ausgelöst wird.</param>
        ''' <returns>Den Wert des Attributes oder Nothing.</returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function TryGetAttributeChar(ByVal Target As XElement, ByVal AttributeName As String, Optional ThrowOnFormatError As Boolean = False) As Char?
            Dim value As String = Target.TryGetAttributeString(AttributeName)
            If value Is Nothing Then Return Nothing
            ' Length is checked directly instead of through Single, so nothing is thrown unless
            ' ThrowOnFormatError asks for it.
            If value.Length = 1 Then Return value(0)
            If ThrowOnFormatError Then Throw New FormatException($"Der Wert des Attributes hat nicht die Länge 1. Wert = '{value}' Länge = {value.Length}")
            Return Nothing
        End Function
#End Region

#Region "Boolean"
        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="Boolean"/>. Im Fall, dass das Attribut fehlt, wird eine <see cref="NullReferenceException"/> ausgelöst.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <returns>Den Wert des Attributes.</returns>
        ''' <exception cref="NullReferenceException">Wird ausgelöst, wenn kein entsprechendes Attribut gefunden wird.</exception>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function GetAttributeBoolean(ByVal Target As XElement, ByVal AttributeName As String) As Boolean
            ' Boolean.Parse accepts only True and False, ignoring case and surrounding whitespace.
            ' The values 1 and 0 throw FormatException.
            Return Boolean.Parse(Target.GetAttributeString(AttributeName))
        End Function

        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="Boolean"/>. Im Fall, dass das Attribut fehlt oder der Wert nicht geparst werden kann, wird Nothing zurückgegeben.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <param name="ThrowOnFormatError">Gibt an, ob bei einem ungültigen Wert eine <see cref="FormatException"/> ausgelöst wird.</param>
        ''' <returns>Den Wert des Attributes oder Nothing.</returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function TryGetAttributeBoolean(ByVal Target As XElement, ByVal AttributeName As String, Optional ThrowOnFormatError As Boolean = False) As Boolean?
            Dim value As String = Target.TryGetAttributeString(AttributeName)
            If value Is Nothing Then Return Nothing
            Dim result As Boolean
            ' Accepts the same text as GetAttributeBoolean, so attributes written as 1 or 0 give
            ' null.
            If Boolean.TryParse(value, result) Then Return result
            If ThrowOnFormatError Then Throw New FormatException($"Der Wert '{value}' kann nicht zu Boolean geparst werden.")
            Return Nothing
        End Function
#End Region

#Region "Integer"
        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="Integer"/>. Im Fall, dass das Attribut fehlt, wird eine <see cref="NullReferenceException"/> ausgelöst.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <returns>Den Wert des Attributes.</returns>
        ''' <exception cref="NullReferenceException">Wird ausgelöst, wenn kein entsprechendes Attribut gefunden wird.</exception>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function GetAttributeInteger(ByVal Target As XElement, ByVal AttributeName As String) As Integer
            ' Parses with the current culture and throws OverflowException outside the Integer
            ' range.
            Return Integer.Parse(Target.GetAttributeString(AttributeName))
        End Function

        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="Integer"/>. Im Fall, dass das Attribut fehlt oder der Wert nicht geparst werden kann, wird Nothing zurückgegeben.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <param name="ThrowOnFormatError">Gibt an, ob bei einem ungültigen Wert eine <see cref="FormatException"/> ausgelöst wird.</param>
        ''' <returns>Den Wert des Attributes oder Nothing.</returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function TryGetAttributeInteger(ByVal Target As XElement, ByVal AttributeName As String, Optional ThrowOnFormatError As Boolean = False) As Integer?
            Dim value As String = Target.TryGetAttributeString(AttributeName)
            If value Is Nothing Then Return Nothing
            Dim result As Integer
            ' TryParse also fails on overflow, so 3000000000 gives null, or FormatException with
            ' the flag.
            If Integer.TryParse(value, result) Then Return result
            If ThrowOnFormatError Then Throw New FormatException($"Der Wert '{value}' kann nicht zu Integer geparst werden.")
            Return Nothing
        End Function
#End Region

#Region "Double"
        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="Double"/>. Im Fall, dass das Attribut fehlt, wird eine <see cref="NullReferenceException"/> ausgelöst.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <returns>Den Wert des Attributes.</returns>
        ''' <exception cref="NullReferenceException">Wird ausgelöst, wenn kein entsprechendes Attribut gefunden wird.</exception>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function GetAttributeDouble(ByVal Target As XElement, ByVal AttributeName As String) As Double
            ' Parses invariant text, as XAttribute writes it, whatever the current culture.
            Return Double.Parse(Target.GetAttributeString(AttributeName), Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="Double"/>. Im Fall, dass das Attribut fehlt oder der Wert nicht geparst werden kann, wird Nothing zurückgegeben.
        ''' </summary>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <param name="ThrowOnFormatError">Gibt an, ob bei einem ungültigen Wert eine <see cref="FormatException"/> ausgelöst wird.</param>
        ''' <returns>Den Wert des Attributes oder Nothing.</returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function TryGetAttributeDouble(ByVal Target As XElement, ByVal AttributeName As String, Optional ThrowOnFormatError As Boolean = False) As Double?
            Dim value As String = Target.TryGetAttributeString(AttributeName)
            If value Is Nothing Then Return Nothing
            Dim result As Double
            ' The same invariant rule applies as in GetAttributeDouble.
            If Double.TryParse(value, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture, result) Then Return result
            If ThrowOnFormatError Then Throw New FormatException($"Der Wert '{value}' kann nicht zu Double geparst werden.")
            Return Nothing
        End Function
#End Region

#Region "Enum"
        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="System.Enum"/>. Im Fall, dass das Attribut fehlt, wird eine <see cref="NullReferenceException"/> ausgelöst.
        ''' </summary>
        ''' <typeparam name="T">Gibt den Typen des <see cref="System.Enum"/> an.</typeparam>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <returns>Den Wert des Attributes.</returns>
        ''' <exception cref="NullReferenceException">Wird ausgelöst, wenn kein entsprechendes Attribut gefunden wird.</exception>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function GetAttributeEnum(Of T As Structure)(ByVal Target As XElement, ByVal AttributeName As String) As T
            ' Structure cannot require an Enum, so this check runs first. A non-enum T throws even
            ' when the attribute is missing.
            If Not GetType(T).IsEnum Then Throw New ArgumentException("Der Typenparameter T muss ein Enum-Typ sein.", "T")
            Return Target.GetAttributeString(AttributeName).ParseToEnum(Of T)
        End Function

        ''' <summary>
        ''' Liefert den Wert des Attributes als <see cref="System.Enum"/>. Im Fall, dass das Attribut fehlt oder der Wert nicht geparst werden kann, wird Nothing zurückgegeben.
        ''' </summary>
        ''' <typeparam name="T">Gibt den Typen des <see cref="System.Enum"/> an.</typeparam>
        ''' <param name="Target">Der Target-Member.</param>
        ''' <param name="AttributeName">Der Name des Attributes, dessen Wert abzurufen ist.</param>
        ''' <param name="ThrowOnFormatError">Gibt an, ob bei einem ungültigen Wert eine <see cref="FormatException"/> ausgelöst wird.</param>
        ''' <returns>Den Wert des Attributes oder Nothing.</returns>
        ''' <remarks></remarks>
        <System.Runtime.CompilerServices.Extension()>
        <System.Diagnostics.DebuggerStepThrough>
        Public Function TryGetAttributeEnum(Of T As Structure)(ByVal Target As XElement, ByVal AttributeName As String, Optional ThrowOnFormatError As Boolean = False) As T?
            ' Checked before the attribute is read, so a wrong T throws ArgumentException whatever
            ' the element holds.
            If Not GetType(T).IsEnum Then Throw New ArgumentException("Der Typenparameter T muss ein Enum-Typ sein.", "T")
            Dim value As String = Target.TryGetAttributeString(AttributeName)
            ' A missing attribute gives null regardless of ThrowOnFormatError.
            If value Is Nothing Then Return Nothing
            Dim result As T
            If value.TryParseToEnum(result) Then Return result
            If ThrowOnFormatError Then Throw New FormatException($"Der Wert '{value}' kann nicht zum angegebenen Enum-Typ '{GetType(T).Name}' geparst werden.")
            Return Nothing
        End Function
#End Region


    End Module

End Namespace
