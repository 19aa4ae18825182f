' Turns loosely typed values into typed arrays, and typed values back into text, for callers that
' work through reflection. ConvertToArray is the public entry point. It picks a TryConvertList*
' helper by comparing the requested array type. That helper casts the incoming List(Of Object) and
' converts it element by element. Any failure is logged and rethrown under a single message.
' GetReflectionOutput goes the other way, rendering a value as XML, as a ";"-joined list through
' ToXml, as a ","-joined array or as its own ToString text; the String() helpers parse text per
' element with Convert and hand the array back through d, and the class keeps no fields, so calls
' share no state.
Imports VisualCronService.XendAppAdapter
Imports System.Text
Imports VisualCron

Namespace VisualCronService
Public Class ReflectionHelper
   ''' <summary>
   ''' Parses each string with Convert.ToInt16 under the current culture, so {"12", "-3"} yields
   ''' {12, -3}. "40000" throws OverflowException, which leaves the method before d is set. The
   ''' Boolean returned is c's default value, so the array reaches the caller only through d.
   ''' </summary>
   Private Function TryConvertInt16(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As Int16()
      Dim index As Int32
      ' Nothing or an empty array returns False at once and leaves d as the caller passed it.
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      ' Sized from b.Length, and index moves in step with For Each, so slot i holds the conversion
      ' of b(i).
      result = New Int16(b.Length - 1) {}
      For Each value As String In b
         result(index) = Convert.ToInt16(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   ''' <summary>
   ''' Leaves d as passed and returns c's default value, False.
   ''' </summary>
   Private Function TryConvertObjectArray(ByVal b As Object(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Return c
   End Function
   ''' <summary>
   ''' Convert.ToBoolean accepts "True" or "False" in any letter case, and a null element becomes
   ''' False. Other text such as "1" throws FormatException out to the caller.
   ''' </summary>
   Private Function TryConvertBoolean(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As Boolean()
      Dim index As Int32
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New Boolean(b.Length - 1) {}
      For Each value As String In b
         result(index) = Convert.ToBoolean(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   ''' <summary>
   ''' Conversion runs inside a Try here. Out-of-range text such as "256", or non-numeric text,
   ''' stops the loop and is discarded by the empty Catch. In that case d keeps its incoming value
   ''' rather than receiving a partly filled array.
   ''' </summary>
   Private Function TryConvertByte(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As Byte()
      Dim index As Int32
      Dim value As String
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New Byte(b.Length - 1) {}
      Try
         For Each value In b
            result(index) = Convert.ToByte(value)
            index = index + 1
         Next
         ' Reached only after every element converted, so a partial array is never handed out.
         d = result
      Catch ex As Exception
      End Try
      Return c
   End Function
   ''' <summary>
   ''' Parsing follows the current culture's separators, so "1,5" reads as 15 where "," groups
   ''' thousands and as 1.5 where it marks decimals. A null element gives 0.
   ''' </summary>
   Private Function TryConvertDecimal(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As Decimal()
      Dim index As Int32
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New Decimal(b.Length - 1) {}
      For Each value As String In b
         result(index) = Convert.ToDecimal(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   ''' <summary>
   ''' Same culture rule as the Decimal helper; a null element gives 0.
   ''' </summary>
   Private Function TryConvertDouble(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As Double()
      Dim index As Int32
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New Double(b.Length - 1) {}
      For Each value As String In b
         result(index) = Convert.ToDouble(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   ''' <summary>
   ''' A null element becomes DateTime.MinValue instead of throwing. The order of day and month in
   ''' the text follows the current culture.
   ''' </summary>
   Private Function TryConvertDate(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As DateTime()
      Dim index As Int32
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New DateTime(b.Length - 1) {}
      For Each value As String In b
         result(index) = Convert.ToDateTime(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   ''' <summary>
   ''' Each string must be exactly one character: "a" gives 'a'. "ab" throws FormatException, and a
   ''' null element throws ArgumentNullException.
   ''' </summary>
   Private Function TryConvertChar(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As Char()
      Dim index As Int32
      Dim value As String
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New Char(b.Length - 1) {}
      For Each value In b
         result(index) = Convert.ToChar(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   ''' <summary>
   ''' SByte spans -128 to 127, so "127" converts and "128" throws OverflowException out of the
   ''' method.
   ''' </summary>
   Private Function TryConvertSByte(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As SByte()
      Dim index As Int32
      Dim value As String
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New SByte(b.Length - 1) {}
      For Each value In b
         result(index) = Convert.ToSByte(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   ''' <summary>
   ''' A null element gives 0; text beyond Int64's range throws OverflowException.
   ''' </summary>
   Private Function TryConvertInt64(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As Int64()
      Dim index As Int32
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New Int64(b.Length - 1) {}
      For Each value As String In b
         result(index) = Convert.ToInt64(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   Private Function TryConvertInt32(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As Int32()
      Dim index As Int32
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New Int32(b.Length - 1) {}
      For Each value As String In b
         result(index) = Convert.ToInt32(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   ''' <summary>
   ''' Shared, unlike the helpers above, so it can be called without an instance. Parsing follows
   ''' the current culture, and digits beyond Single's precision are rounded.
   ''' </summary>
   Private Shared Function TryConvertSingle(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As Single()
      Dim index As Int32
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New Single(b.Length - 1) {}
      For Each value As String In b
         result(index) = Convert.ToSingle(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   ''' <summary>
   ''' "65535" is the largest accepted value; "-1" throws OverflowException.
   ''' </summary>
   Private Shared Function TryConvertUInt16(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As UInt16()
      Dim index As Int32
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New UInt16(b.Length - 1) {}
      For Each value As String In b
         result(index) = Convert.ToUInt16(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   ''' <summary>
   ''' Accepts up to 18446744073709551615; any negative text throws OverflowException.
   ''' </summary>
   Private Shared Function TryConvertUInt64(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As UInt64()
      Dim index As Int32
      Dim value As String
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New UInt64(b.Length - 1) {}
      For Each value In b
         result(index) = Convert.ToUInt64(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   Private Shared Function TryConvertUInt32(ByVal b As String(), ByRef d As Object) As Boolean
      Dim c As Boolean
      Dim result As UInt32()
      Dim index As Int32
      If b Is Nothing OrElse b.Length <= 0 Then
         Return False
      End If
      result = New UInt32(b.Length - 1) {}
      For Each value As String In b
         result(index) = Convert.ToUInt32(value)
         index = index + 1
      Next
      d = result
      Return c
   End Function
   ''' <summary>
   ''' Nothing gives Nothing. Otherwise b must be a List(Of Object) exactly, or DirectCast throws
   ''' InvalidCastException. Each element keeps its ToString text, so {1, True} gives {"1", "True"},
   ''' while a Nothing element throws NullReferenceException. An empty list gives an empty array,
   ''' not Nothing.
   ''' </summary>
   Private Shared Function TryConvertList(ByVal b As Object) As String()
      Dim c As List(Of String) = Nothing
      If b IsNot Nothing Then
         c = New List(Of String)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(i.ToString())
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   ''' <summary>
   ''' CType from Object uses Visual Basic's runtime conversion. A boxed Long 5 and the string "5"
   ''' both become 5, Nothing becomes 0, and 2.5 rounds to 2 because ties go to the even value.
   ''' </summary>
   Private Shared Function TryConvertListInteger(ByVal b As Object) As Int32()
      Dim c As List(Of Int32) = Nothing
      If b IsNot Nothing Then
         c = New List(Of Int32)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, Int32))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   ''' <summary>
   ''' Elements must be dates or text Visual Basic can parse as a date. A Nothing element becomes
   ''' DateTime.MinValue.
   ''' </summary>
   Private Shared Function TryConvertListDate(ByVal b As Object) As DateTime()
      Dim c As List(Of DateTime) = Nothing
      If b IsNot Nothing Then
         c = New List(Of DateTime)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, DateTime))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   ''' <summary>
   ''' Elements outside -32768 to 32767, such as 40000, throw OverflowException.
   ''' </summary>
   Private Shared Function TryConvertListInt16(ByVal b As Object) As Int16()
      Dim c As List(Of Int16) = Nothing
      If b IsNot Nothing Then
         c = New List(Of Int16)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, Int16))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   Private Shared Function TryConvertListInt32(ByVal b As Object) As Int32()
      Dim c As List(Of Int32) = Nothing
      If b IsNot Nothing Then
         c = New List(Of Int32)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, Int32))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   Private Shared Function TryConvertListInt64(ByVal b As Object) As Int64()
      Dim c As List(Of Int64) = Nothing
      If b IsNot Nothing Then
         c = New List(Of Int64)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, Int64))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   ''' <summary>
   ''' Numeric elements convert as nonzero to True and zero to False. Text such as "True" or "1" is
   ''' parsed.
   ''' </summary>
   Private Shared Function TryConvertListBoolean(ByVal b As Object) As Boolean()
      Dim c As List(Of Boolean) = Nothing
      If b IsNot Nothing Then
         c = New List(Of Boolean)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, Boolean))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   ''' <summary>
   ''' Elements outside 0 to 255, such as 300 or -1, throw OverflowException.
   ''' </summary>
   Private Shared Function TryConvertListByte(ByVal b As Object) As Byte()
      Dim c As List(Of Byte) = Nothing
      If b IsNot Nothing Then
         c = New List(Of Byte)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, Byte))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   ''' <summary>
   ''' A string element contributes its first character, so "xy" gives 'x'. A numeric element cannot
   ''' be cast to Char and throws InvalidCastException.
   ''' </summary>
   Private Shared Function TryConvertListChar(ByVal b As Object) As Char()
      Dim c As List(Of Char) = Nothing
      If b IsNot Nothing Then
         c = New List(Of Char)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, Char))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   Private Shared Function TryConvertListDecimal(ByVal b As Object) As Decimal()
      Dim c As List(Of Decimal) = Nothing
      If b IsNot Nothing Then
         c = New List(Of Decimal)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, Decimal))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   Private Shared Function TryConvertListDouble(ByVal b As Object) As Double()
      Dim c As List(Of Double) = Nothing
      If b IsNot Nothing Then
         c = New List(Of Double)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, Double))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   Private Shared Function TryConvertListSByte(ByVal b As Object) As SByte()
      Dim c As List(Of SByte) = Nothing
      If b IsNot Nothing Then
         c = New List(Of SByte)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, SByte))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   ''' <summary>
   ''' Produces Single values; the name's "Float" stands for Single.
   ''' </summary>
   Private Shared Function TryConvertListFloat(ByVal b As Object) As Single()
      Dim c As List(Of Single) = Nothing
      If b IsNot Nothing Then
         c = New List(Of Single)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, Single))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   ''' <summary>
   ''' Any negative element throws OverflowException, as in the UInt32 and UInt64 helpers below.
   ''' </summary>
   Private Shared Function TryConvertListUInt16(ByVal b As Object) As UInt16()
      Dim c As List(Of UInt16) = Nothing
      If b IsNot Nothing Then
         c = New List(Of UInt16)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, UInt16))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   Private Shared Function TryConvertListUInt32(ByVal b As Object) As UInt32()
      Dim c As List(Of UInt32) = Nothing
      If b IsNot Nothing Then
         c = New List(Of UInt32)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, UInt32))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   Private Shared Function TryConvertListUInt64(ByVal b As Object) As UInt64()
      Dim c As List(Of UInt64) = Nothing
      If b IsNot Nothing Then
         c = New List(Of UInt64)()
         For Each i As Object In DirectCast(b, List(Of Object))
            c.Add(CType(i, UInt64))
         Next
         Return c.ToArray()
      End If
      Return Nothing
   End Function
   ''' <summary>
   ''' Returns True whenever no exception occurs, and destObj is Nothing when srcObj is Nothing.
   ''' Failures are logged with the inner exception and rethrown as a plain Exception whose message
   ''' names typeOfData. These include a source that is not a List(Of Object), an out-of-range value
   ''' and a non-array typeOfData. For example, List(Of Object){1, "2"} with typeOfData Int32()
   ''' gives Int32(){1, 2}.
   ''' </summary>
   Public Shared Function ConvertToArray(srcObj As Object, ByRef destObj As Object, typeOfData As Type, VR As VariableReplacerClass) As Boolean
      Dim sucess As Boolean
      ' Cleared before any conversion, so a call that throws leaves the caller's variable as
      ' Nothing, not its earlier value.
      destObj = Nothing
      Try
         ' Types are compared by identity with Is, top to bottom, and the first matching branch
         ' decides the conversion.
         If typeOfData Is GetType(Int16()) Then
            destObj = TryConvertListInt16(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(String()) Then
            destObj = TryConvertList(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(Int32()) Then
            destObj = TryConvertListInt32(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(Integer()) Then
            destObj = TryConvertListInteger(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(Boolean()) Then
            destObj = TryConvertListBoolean(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(Byte()) Then
            destObj = TryConvertListByte(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(Char()) Then
            destObj = TryConvertListChar(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(DateTime()) Then
            destObj = TryConvertListDate(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(Decimal()) Then
            destObj = TryConvertListDecimal(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(Double()) Then
            destObj = TryConvertListDouble(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(Int64()) Then
            destObj = TryConvertListInt64(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(SByte()) Then
            destObj = TryConvertListSByte(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(Single()) Then
            destObj = TryConvertListFloat(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(UInt16()) Then
            destObj = TryConvertListUInt16(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(UInt32()) Then
            destObj = TryConvertListUInt32(srcObj)
            sucess = True
         ElseIf typeOfData Is GetType(UInt64()) Then
            destObj = TryConvertListUInt64(srcObj)
            sucess = True
         Else
            ' Unmatched array types take the list's values as they are, in an array of
            ' typeOfData's element type.
            If srcObj IsNot Nothing Then
               Dim items As List(Of Object) = DirectCast(srcObj, List(Of Object))
               ' For a typeOfData that is not an array, GetElementType returns Nothing and
               ' CreateInstance throws; that lands in the Catch below.
               Dim arr As Array = Array.CreateInstance(typeOfData.GetElementType(), items.Count)
               For index As Integer = 0 To items.Count - 1
                  ' SetValue throws InvalidCastException when an item does not fit the element
                  ' type, such as a String placed into a Guid array. That also reaches the Catch.
                  arr.SetValue(items(index), index)
               Next
               destObj = arr
            End If
            sucess = True
         End If
      Catch ex As Exception
         ' The original exception goes only to the log; the caller sees just this message.
         Dim errorMessage As String = "Unknown type: " & typeOfData.ToString() & ", parameter not converted."
         ServiceLogEvents.AddToLog(errorMessage, ex)
         Throw New Exception(errorMessage)
      End Try
      Return sucess
   End Function
   ''' <summary>
   ''' Returns String.Empty for Nothing. XML output is tried first when requested, and if it throws,
   ''' that failure is ignored and the value is rendered as plain text instead.
   ''' </summary>
   Friend Shared Function GetReflectionOutput(value As Object, ro As ReflectionOutputClass) As String
      Dim typename As String = String.Empty
      Dim returnstring As String = String.Empty
      Dim valuestring As String = String.Empty
      If value Is Nothing Then
         Return String.Empty
      End If
      Try
         ' ro is dereferenced only here, inside the Try, so a Nothing ro also falls through to the
         ' text path.
         If ro.ReflectionOutputType = ReflectionOutputClass.ReflectionOutputT.SS_Xml Then
            returnstring = Xml.ReflectionToXml(value)
            Return returnstring
         End If
      Catch ex As Exception
      End Try
      Try
         ' When MRParam recognises the runtime type name, ToXml renders the value with that name;
         ' otherwise arrays and single values are rendered below.
         If MRParam.IsItASpecialType(value.[GetType]().ToString(), typename) Then
            returnstring = ToXml(value.[GetType]().ToString(), typename, value)
            Return returnstring
         Else
            ' For example, Int32(){1, 2, 3} builds "1,2,3," and trims it to "1,2,3", and an empty
            ' array gives "". A Nothing element throws NullReferenceException, and the whole call
            ' then returns "[BinaryData]".
            If TypeOf value Is Array Then
               Dim sb As New StringBuilder()
               For Each o As Object In DirectCast(value, Array)
                  sb.Append(o.ToString())
                  sb.Append(",")
               Next
               ' Only the separator after the last element is removed, so the last element keeps
               ' its own text. For example, {"a", "b,"} builds "a,b,," and returns "a,b,".
               If sb.Length > 0 Then sb.Length -= 1
               valuestring = sb.ToString()
               sb = Nothing
            Else
               valuestring = value.ToString()
            End If
         End If
      Catch ex As Exception
         ' Any failure while rendering, including one raised inside ToXml, becomes this fixed
         ' marker instead of propagating.
         Return "[BinaryData]"
      End Try
      Return valuestring
   End Function
   ''' <summary>
   ''' Only a tn beginning with "GetList" produces output; any other name returns "". Count and
   ''' GetEnumerator are looked up by name through reflection. If obj lacks either, prop or m is
   ''' Nothing and the resulting NullReferenceException reaches the caller's Catch. Elements are
   ''' joined with ";", so a list holding "a" and "b" yields "a;b".
   ''' </summary>
   Private Shared Function ToXml(tn As String, typename As String, obj As Object) As String
      Dim sb As StringBuilder
      Dim objs As Object()
      Dim prop As Reflection.PropertyInfo
      Dim e As IEnumerator
      Dim ncount As Integer
      Dim m As Reflection.MethodInfo
      sb = New StringBuilder()
      If tn.StartsWith("GetList") Then
         m = obj.[GetType]().GetMethod("GetEnumerator")
         prop = obj.[GetType]().GetProperty("Count")
         objs = Nothing
         ncount = CInt(prop.GetValue(obj, objs))
         objs = New Object(ncount) {}
         ' Each element's ToString text is appended with a trailing ";"; a Nothing element throws
         ' NullReferenceException to the caller.
         e = DirectCast(m.Invoke(obj, Nothing), IEnumerator)
         Dim x As Object = m.Invoke(obj, Nothing)
         Do While e.MoveNext()
            sb.Append(e.Current.ToString())
            sb.Append(";")
         Loop
      End If
      ' Trims the trailing ";" only when something was appended, so an empty list or an unmatched
      ' tn returns "".
      If sb.Length > 0 Then sb.Length -= 1
      Return sb.ToString()
   End Function
End Class
End Namespace
