' Stand-in for Nemiro.OAuth's UniValue: a JSON value (object, array, string, number, boolean or
' empty) read and built with JavaScriptSerializer, with the members the program calls.

Namespace Global.Nemiro.OAuth

    ''' <summary>
    ''' Wraps a value as JavaScriptSerializer gives it: Dictionary(Of String, Object) for an object,
    ''' Object() for an array, a string, number or boolean, or Nothing when empty. A missing key
    ''' reads as an empty value, never an exception.
    ''' </summary>
    Public Class UniValue
        Implements IEnumerable(Of UniValue), IConvertible

        Private Shared ReadOnly m_Serializer As New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}
        Private m_Value As Object

        Friend Sub New(ByVal value As Object)
            m_Value = value
        End Sub

        ''' <summary>A new empty value each time; setting a key on it makes it an object.</summary>
        Public Shared ReadOnly Property Empty As UniValue
            Get
                Return New UniValue(Nothing)
            End Get
        End Property

        ''' <summary>The value of a JSON text, or the text itself when it is not JSON.</summary>
        Friend Shared Function ParseJson(ByVal strText As String) As UniValue
            Try
                Return New UniValue(m_Serializer.DeserializeObject(strText))
            Catch ex As ArgumentException
                Return New UniValue(strText)
            End Try
        End Function

        Public ReadOnly Property HasValue As Boolean
            Get
                Return m_Value IsNot Nothing
            End Get
        End Property

        Public Function ContainsKey(ByVal key As String) As Boolean
            Dim dObject As Dictionary(Of String, Object) = TryCast(m_Value, Dictionary(Of String, Object))
            Return dObject IsNot Nothing AndAlso dObject.ContainsKey(key)
        End Function

        ''' <summary>
        ''' The member of an object; empty when this is not an object or has no such key. Setting a
        ''' member of an empty value turns it into an object.
        ''' </summary>
        Default Public Property Item(ByVal key As String) As UniValue
            Get
                If ContainsKey(key) Then Return New UniValue(DirectCast(m_Value, Dictionary(Of String, Object))(key))
                Return Empty
            End Get
            Set(ByVal value As UniValue)
                If m_Value Is Nothing Then m_Value = New Dictionary(Of String, Object)
                DirectCast(m_Value, Dictionary(Of String, Object))(key) = If(value Is Nothing, Nothing, value.m_Value)
            End Set
        End Property

        ''' <summary>A string as its text, empty as "", anything else as JSON.</summary>
        Public Overrides Function ToString() As String
            If m_Value Is Nothing Then Return String.Empty
            If TypeOf m_Value Is String Then Return CStr(m_Value)
            Return m_Serializer.Serialize(m_Value)
        End Function

        Public Shared Operator =(ByVal a As UniValue, ByVal b As String) As Boolean
            Return String.Equals(If(a Is Nothing, Nothing, a.ToString()), b)
        End Operator

        Public Shared Operator <>(ByVal a As UniValue, ByVal b As String) As Boolean
            Return Not a = b
        End Operator

        Public Shared Widening Operator CType(ByVal value As String) As UniValue
            Return New UniValue(value)
        End Operator

        Public Shared Widening Operator CType(ByVal value As Boolean) As UniValue
            Return New UniValue(value)
        End Operator

        ''' <summary>The items of an array; nothing for any other value.</summary>
        Public Function GetEnumerator() As IEnumerator(Of UniValue) Implements IEnumerable(Of UniValue).GetEnumerator
            Dim lItems As New List(Of UniValue)
            If TypeOf m_Value Is Object() Then
                For Each oItem As Object In DirectCast(m_Value, Object())
                    lItems.Add(New UniValue(oItem))
                Next
            End If
            Return lItems.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

#Region "IConvertible: Convert.ToBoolean and the like convert the wrapped value; empty gives the default"

        Private Function GetTypeCodeOfValue() As TypeCode Implements IConvertible.GetTypeCode
            Return TypeCode.Object
        End Function

        Private Function ToBooleanValue(ByVal provider As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return Convert.ToBoolean(m_Value, provider)
        End Function

        Private Function ToCharValue(ByVal provider As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Convert.ToChar(m_Value, provider)
        End Function

        Private Function ToSByteValue(ByVal provider As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Convert.ToSByte(m_Value, provider)
        End Function

        Private Function ToByteValue(ByVal provider As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Convert.ToByte(m_Value, provider)
        End Function

        Private Function ToInt16Value(ByVal provider As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Convert.ToInt16(m_Value, provider)
        End Function

        Private Function ToUInt16Value(ByVal provider As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Convert.ToUInt16(m_Value, provider)
        End Function

        Private Function ToInt32Value(ByVal provider As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Convert.ToInt32(m_Value, provider)
        End Function

        Private Function ToUInt32Value(ByVal provider As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Convert.ToUInt32(m_Value, provider)
        End Function

        Private Function ToInt64Value(ByVal provider As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Convert.ToInt64(m_Value, provider)
        End Function

        Private Function ToUInt64Value(ByVal provider As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Convert.ToUInt64(m_Value, provider)
        End Function

        Private Function ToSingleValue(ByVal provider As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return Convert.ToSingle(m_Value, provider)
        End Function

        Private Function ToDoubleValue(ByVal provider As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Convert.ToDouble(m_Value, provider)
        End Function

        Private Function ToDecimalValue(ByVal provider As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return Convert.ToDecimal(m_Value, provider)
        End Function

        Private Function ToDateTimeValue(ByVal provider As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return Convert.ToDateTime(m_Value, provider)
        End Function

        Private Function ToStringValue(ByVal provider As IFormatProvider) As String Implements IConvertible.ToString
            Return ToString()
        End Function

        Private Function ToTypeValue(ByVal conversionType As Type, ByVal provider As IFormatProvider) As Object Implements IConvertible.ToType
            If conversionType Is GetType(String) Then Return ToString()
            Return Convert.ChangeType(m_Value, conversionType, provider)
        End Function

#End Region

    End Class

End Namespace
