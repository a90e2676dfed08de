Imports System.Globalization
Imports System.Reflection
Imports Microsoft.VisualBasic.CompilerServices

Namespace Global.InovarMais.Core

    ''' <summary>
    ''' Converts cell and property values the way the helpers' callers read them: DBNull and Nothing are
    ''' "no value"; otherwise VB's own conversions (CInt, CStr, CBool, CDate ...), so that tinyint,
    ''' smallint, bigint, decimal and bit values become Integer, Double and Boolean.
    ''' </summary>
    Friend NotInheritable Class ValueConversion

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Nothing and DBNull both count as no value, so a NULL cell and an unset property are
        ''' treated alike: Distinct skips them, ToOrDefault returns its default and TryConvert
        ''' returns False.
        ''' </summary>
        Friend Shared Function IsNull(value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is DBNull
        End Function

        ''' <summary>Converts value to target; False when value is null or cannot be converted.</summary>
        Friend Shared Function TryConvert(value As Object, target As Type, ByRef result As Object) As Boolean
            ' Cleared first, so a False return always leaves result as Nothing, whatever the
            ' caller passed in.
            result = Nothing
            If IsNull(value) Then Return False
            ' A Nullable target such as Integer? is converted to its underlying Integer; the boxed
            ' Integer then unboxes into the Nullable when ToOrDefault or ToStrict casts it.
            Dim plain As Type = If(Nullable.GetUnderlyingType(target), target)
            ' A value already of the target type, or of a type derived from it, passes through
            ' unchanged.
            If plain.IsInstanceOfType(value) Then
                result = value
                Return True
            End If
            Try
                ' For enums, strings are parsed by member name, ignoring case ("active" matches
                ' Active), and numbers go through Long, so a tinyint or decimal code maps to the
                ' member with that value.
                If plain.IsEnum Then
                    If TypeOf value Is String Then
                        result = [Enum].Parse(plain, DirectCast(value, String), True)
                    Else
                        result = [Enum].ToObject(plain, Conversions.ToLong(value))
                    End If
                ElseIf TypeOf value Is Boolean AndAlso IsNumber(plain) Then
                    ' A bit column read as a number is 1 or 0 (CInt(True) would give -1).
                    result = Convert.ChangeType(If(DirectCast(value, Boolean), 1, 0), plain, CultureInfo.InvariantCulture)
                ElseIf plain Is GetType(String) Then
                    ' CStr rules rather than Object.ToString, so a Boolean becomes "True" or
                    ' "False".
                    result = Conversions.ToString(value)
                Else
                    ' VB conversion rules: the string "12" to Integer gives 12, and a Decimal 2.5
                    ' to Integer rounds to even, giving 2.
                    result = Conversions.ChangeType(value, plain)
                End If
                Return True
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse
                                       TypeOf ex Is OverflowException OrElse TypeOf ex Is ArgumentException
                ' Only these four exception types mean that the value cannot be converted; any
                ' other exception reaches the caller. For example, 300 to Byte overflows, so this
                ' returns False.
                result = Nothing
                Return False
            End Try
        End Function

        ''' <summary>value as T, or defaultValue when value is null or cannot be converted.</summary>
        Friend Shared Function ToOrDefault(Of T)(value As Object, defaultValue As T) As T
            Dim result As Object = Nothing
            ' A NULL value, an unconvertible value and, through DataRows.Cell, a missing column
            ' all give defaultValue, and callers cannot tell these cases apart.
            If Not TryConvert(value, GetType(T), result) Then Return defaultValue
            ' The cast holds because TryConvert gave either a value of T or, for a Nullable T, a
            ' value of its underlying type.
            Return DirectCast(result, T)
        End Function

        ''' <summary>value as T; throws InvalidCastException when a non-null value cannot be converted.</summary>
        Friend Shared Function ToStrict(Of T)(value As Object) As T
            Dim result As Object = Nothing
            ' Distinct and ToDictionary check IsNull before calling, so only non-null values reach
            ' here from them.
            If TryConvert(value, GetType(T), result) Then Return DirectCast(result, T)
            Throw New InvalidCastException(String.Format("Cannot convert '{0}' ({1}) to {2}.",
                                                         value, value.GetType().Name, GetType(T).Name))
        End Function

        Private Shared Function IsNumber(t As Type) As Boolean
            ' The eleven numeric type codes; Char, Boolean, Date and String are not numbers here.
            Select Case Type.GetTypeCode(t)
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' A reader of the member named name on objects of type itemType: a DataRow's column, a data-layer
        ''' record's column (its GetColumnValue), or a public property or field, matched case-insensitively.
        ''' </summary>
        Friend Shared Function MemberReader(itemType As Type, name As String) As Func(Of Object, Object)
            ' Joining the full type identity with the lower-cased name lets "Nome" and "nome"
            ' share one cached reader, while same-named types from different assemblies keep
            ' separate entries.
            Dim key As String = itemType.AssemblyQualifiedName & "|" & name.ToLowerInvariant()
            SyncLock readers
                Dim found As Func(Of Object, Object) = Nothing
                If readers.TryGetValue(key, found) Then Return found
            End SyncLock
            ' Built outside the lock, so two threads may both build a reader for one key; the
            ' later one overwrites an equivalent entry. If BuildReader throws, nothing is cached
            ' and the next call tries again.
            Dim reader As Func(Of Object, Object) = BuildReader(itemType, name)
            SyncLock readers
                readers(key) = reader
            End SyncLock
            Return reader
        End Function

        ''' <summary>
        ''' A cache shared by every call and never cleared.
        ''' </summary>
        Private Shared ReadOnly readers As New Dictionary(Of String, Func(Of Object, Object))

        Private Shared Function BuildReader(itemType As Type, name As String) As Func(Of Object, Object)
            ' DataRows and DataRowViews are read by column name on each call, so a missing column
            ' fails in the indexer at read time, not here.
            If GetType(DataRow).IsAssignableFrom(itemType) Then
                Return Function(item) DirectCast(item, DataRow)(name)
            End If
            If GetType(DataRowView).IsAssignableFrom(itemType) Then
                Return Function(item) DirectCast(item, DataRowView)(name)
            End If

            Dim prop As PropertyInfo = FindByName(itemType.GetProperties(BindingFlags.Public Or BindingFlags.Instance).
                                                  Where(Function(p) p.CanRead AndAlso p.GetIndexParameters().Length = 0), name)
            Dim field As FieldInfo = Nothing
            ' Fields are searched only when no readable, non-indexed public property matches.
            If prop Is Nothing Then field = FindByName(itemType.GetFields(BindingFlags.Public Or BindingFlags.Instance), name)
            Dim byMember As Func(Of Object, Object) = Nothing
            If prop IsNot Nothing Then
                byMember = Function(item) prop.GetValue(item, Nothing)
            ElseIf field IsNot Nothing Then
                byMember = Function(item) field.GetValue(item)
            End If

            ' Data-layer records are read by database column name, which the callers pass (X.Columns.Y).
            Dim columnValue As MethodInfo = FindColumnValueMethod(itemType)
            ' A GetColumnValue method takes precedence over a same-named property or field: the
            ' name is tried first as a database column.
            If columnValue IsNot Nothing Then
                Return Function(item)
                           Try
                               Return columnValue.Invoke(item, New Object() {name})
                           Catch ex As TargetInvocationException When byMember IsNot Nothing
                               ' If GetColumnValue throws and a property or field matched, that
                               ' member's value is used instead; with no such member, the
                               ' TargetInvocationException reaches the caller.
                               Return byMember(item)
                           End Try
                       End Function
            End If
            If byMember IsNot Nothing Then Return byMember
            ' Lists.Distinct lets this escape on the first item of a type that has no column
            ' method and no matching member.
            Throw New ArgumentException(String.Format("{0} has no column, property or field named '{1}'.", itemType.Name, name), NameOf(name))
        End Function

        Private Shared Function FindColumnValueMethod(itemType As Type) As MethodInfo
            Dim t As Type = itemType
            While t IsNot Nothing
                ' DeclaredOnly checks each level of the hierarchy separately, from itemType up
                ' through its base types, so the most-derived GetColumnValue is found first;
                ' non-public ones count too.
                Dim candidates = t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly).
                    Where(Function(m) m.Name = "GetColumnValue" AndAlso m.GetParameters().Length = 1 AndAlso
                                      m.GetParameters()(0).ParameterType Is GetType(String)).ToList()
                Dim plain As MethodInfo = candidates.FirstOrDefault(Function(m) Not m.IsGenericMethodDefinition)
                If plain IsNot Nothing Then Return plain
                Dim generic As MethodInfo = candidates.FirstOrDefault(Function(m) m.IsGenericMethodDefinition AndAlso m.GetGenericArguments().Length = 1)
                ' A generic GetColumnValue(Of T)(String) is used only when no plain overload
                ' exists, and is closed as GetColumnValue(Of Object).
                If generic IsNot Nothing Then Return generic.MakeGenericMethod(GetType(Object))
                t = t.BaseType
            End While
            Return Nothing
        End Function

        Private Shared Function FindByName(Of M As MemberInfo)(members As IEnumerable(Of M), name As String) As M
            Dim list As List(Of M) = members.ToList()
            Dim exact As M = list.FirstOrDefault(Function(x) x.Name = name)
            If exact IsNot Nothing Then Return exact
            ' An exact case-sensitive match wins; only when there is none is the first
            ' case-insensitive match taken, in the order the members are listed.
            Return list.FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

    End Class

End Namespace
