' Converts values between QBFC interop field types and plain objects. The setters clear the QBFC
' field when given Nothing, DBNull or an empty string, and otherwise store the value's text. The
' getters copy a field's value out only when the field exists and is set, and return whether they
' did.
Imports ArrayExtensions

Imports MiroRia.Data

Imports SSSettings.Settings

Imports SSEncrypt.Encryption

Imports ObraVan.SpecialExtensions

Namespace QBConversion
<HideModuleName()>
Public Module QBConversion

	''' <summary>
	''' Empty strings are treated like missing values, so SetEmpty is used instead of setting "".
	''' </summary>
	Public Sub StringToQBStringType(s As Interop.QBFC16.IQBStringType, val As Object)
		If val Is Nothing OrElse IsDBNull(val) OrElse String.IsNullOrEmpty(val.ToString) Then
			s.SetEmpty()
		Else
			s.SetValue(val.ToString)
		End If
	End Sub

	Public Sub StringToQBIDType(s As Interop.QBFC16.IQBIDType, val As Object)
		If val Is Nothing OrElse IsDBNull(val) OrElse String.IsNullOrEmpty(val.ToString) Then
			s.SetEmpty()
		Else
			s.SetValue(val.ToString)
		End If
	End Sub


	''' <summary>
	''' When the field is missing or unset, o keeps its prior value and False is returned. Callers
	''' such as SendTimeActivity rely on this to leave their defaults in place.
	''' </summary>
	Public Function QBIdToObject(s As Interop.QBFC16.IQBIDType, ByRef o As Object) As Boolean
		If (s IsNot Nothing) AndAlso s.IsSet Then
			o = s.GetValue
			Return True
		End If
		Return False
	End Function


	Public Function QBBoolToObject(s As Interop.QBFC16.IQBBoolType, ByRef o As Object) As Boolean
		If (s IsNot Nothing) AndAlso s.IsSet Then
			o = s.GetValue
			Return True
		End If
		Return False
	End Function

	Public Function QBQuanToObject(s As Interop.QBFC16.IQBQuanType, ByRef o As Object) As Boolean
		If (s IsNot Nothing) AndAlso s.IsSet Then
			o = s.GetValue
			Return True
		End If
		Return False
	End Function

	Public Function QBPriceToObject(s As Interop.QBFC16.IQBPriceType, ByRef o As Object) As Boolean
		If (s IsNot Nothing) AndAlso s.IsSet Then
			o = s.GetValue
			Return True
		End If
		Return False
	End Function

	Public Function QBAmountToObject(s As Interop.QBFC16.IQBAmountType, ByRef o As Object) As Boolean
		If (s IsNot Nothing) AndAlso s.IsSet Then
			o = s.GetValue
			Return True
		End If
		Return False
	End Function


	Public Function QBStringToObject(s As Interop.QBFC16.IQBStringType, ByRef o As Object) As Boolean
		If (s IsNot Nothing) AndAlso s.IsSet Then
			o = s.GetValue
			Return True
		End If
		Return False
	End Function


	Public Function QBDateToObject(s As Interop.QBFC16.IQBDateType, ByRef o As Object) As Boolean
		If (s IsNot Nothing) AndAlso s.IsSet Then
			o = s.GetValue
			Return True
		End If
		Return False
	End Function


End Module
End Namespace
