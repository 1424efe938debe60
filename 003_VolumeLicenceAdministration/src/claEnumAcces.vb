' Reads custom attributes placed on enum members and returns their text, falling back to the
' member name, a caller-supplied default or an empty string when the attribute is absent. Each
' lookup finds the enum field whose name matches the value's ToString and asks it for one
' attribute type. A single lazily created instance is handed out under a lock, though every lookup
' is shared and needs no instance.
Imports System.ComponentModel

Public Class claEnumAcces
	Shared cm As claEnumAcces = Nothing
	Shared ReadOnly syncObject As New Object
	Private Sub New()
	End Sub

	Public Shared Function GetInstance() As claEnumAcces
		SyncLock syncObject
			' The check and creation both sit inside the lock, so concurrent first calls still
			' produce only one instance.
			If cm Is Nothing Then cm = New claEnumAcces
			Return cm
		End SyncLock
	End Function

	Public Shared Function GetDescription(ByVal p_enum As [Enum]) As String
		Dim str As String = String.Empty
		' A value that names no single member, such as an undefined 7 whose ToString is "7", finds
		' no field.
		Dim info As Reflection.FieldInfo = p_enum.GetType().GetField(p_enum.ToString())
		If info Is Nothing Then Return String.Empty
		Dim attributeByType As DescriptionAttribute = DirectCast(Attribute.GetCustomAttribute(info, GetType(DescriptionAttribute)), DescriptionAttribute)
		If attributeByType Is Nothing Then
			' With no description attribute the member's own name is returned.
			str = p_enum.ToString
		Else
			str = attributeByType.Description
		End If
		Return str
	End Function

	Public Shared Function GetSourceLocalisation(ByVal p_enum As [Enum], ByVal p_SourceDefaut As String) As String
		Dim src As String = p_SourceDefaut

		Dim info As Reflection.FieldInfo = p_enum.GetType().GetField(p_enum.ToString())
		' A value that names no member yields p_SourceDefaut.
		If info Is Nothing Then Return p_SourceDefaut
		Dim att As Attribut_Source_Localisation = DirectCast(Attribute.GetCustomAttribute(info, GetType(Attribut_Source_Localisation)), Attribut_Source_Localisation)
		If att Is Nothing Then
			Return p_SourceDefaut
		Else
			src = att.SourceLocalisation
		End If
		Return src
	End Function

	Public Shared Function GetCodeLocalisation(ByVal p_enum As [Enum]) As String
		Dim local As String = String.Empty

		Dim att As Attribut_Localisation = DirectCast(Attribute.GetCustomAttribute(p_enum.GetType().GetField(p_enum.ToString()), GetType(Attribut_Localisation)), Attribut_Localisation)
		If att Is Nothing Then
			' A missing localisation attribute yields the member name, not an empty string.
			Return p_enum.ToString
		Else
			local = att.CodeLocalisation
		End If
		Return local
	End Function

	Public Shared Function GetImageCritere(ByVal p_enum As [Enum]) As String
		Dim local As String = String.Empty

		Dim att As Attribut_Image = DirectCast(Attribute.GetCustomAttribute(p_enum.GetType().GetField(p_enum.ToString()), GetType(Attribut_Image)), Attribut_Image)
		If att Is Nothing Then
			Return p_enum.ToString
		Else
			local = att.ImageCritere
		End If
		Return local
	End Function

	Public Shared Function GetAttribut_Source(ByVal p_enum As [Enum]) As String
		Dim local As String = String.Empty

		Dim att As Attribut_Source = DirectCast(Attribute.GetCustomAttribute(p_enum.GetType().GetField(p_enum.ToString()), GetType(Attribut_Source)), Attribut_Source)
		' Without the attribute the result stays empty, unlike the name fallback used by the other
		' lookups.
		If att IsNot Nothing Then local = att.Valeur
		Return local
	End Function

End Class
