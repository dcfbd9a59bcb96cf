' Decides which recovered files a scan keeps, based on their extension. Extension arrays from
' FileDirectoryInfo are normalized into case-insensitive sets. ScanPredicate.Create takes the
' checkbox choices once and fixes them for the scan. When all six categories or none are ticked,
' it returns an accept-all or reject-all predicate without building any sets. Otherwise it builds
' the union of the ticked categories and the union of every catalogued category. ShouldInclude
' admits an extension found in the ticked union, or, when Other is ticked, one that is empty or
' absent from every catalogued category.
Imports WMPCL

Namespace FileUndelete
''' <summary>
''' Shared metadata and lists for file-type categorized scan during undelete.
''' Extension lists come from WMPCL.FileDirectoryInfo (Picture, Audio, Video, Document, Compressed).
''' </summary>
Friend NotInheritable Class UndeleteFileTypeScan

	Public Const TagPicture As String = "Picture"
	Public Const TagAudio As String = "Audio"
	Public Const TagVideo As String = "Video"
	Public Const TagDocument As String = "Document"
	Public Const TagCompressed As String = "Compressed"
	Public Const TagOther As String = "Other"

	''' <summary>
	''' Lists the six tags in this order, with Other last.
	''' </summary>
	Public Shared ReadOnly AllCategoryTags() As String = { _
		TagPicture, TagAudio, TagVideo, TagDocument, TagCompressed, TagOther _
	}

	''' <summary>Normalizes extension to lowercase with leading dot (e.g. ".jpg"). Empty inputs become "".</summary>
	Public Shared Function NormalizeExtension(ByVal extOrDotExt As String) As String
		If String.IsNullOrEmpty(extOrDotExt) Then
			Return ""
		End If
		' Trimming before lowercasing turns " JPG " into ".jpg" below, while whitespace-only input
		' becomes empty and is caught by the next check.
		Dim t As String = extOrDotExt.Trim().ToLowerInvariant()
		If t.Length = 0 Then
			Return ""
		End If
		' Both "jpg" and ".JPG" end up as ".jpg", so extensions written with or without a dot
		' compare equal.
		If t(0) <> "."c Then
			t = "." & t
		End If
		Return t
	End Function

	Public Shared Function NormalizeExtensionFromFileName(ByVal fileName As String) As String
		If String.IsNullOrEmpty(fileName) Then
			Return ""
		End If
		' Path.GetExtension keeps only the last dotted segment, so "a.tar.gz" gives ".gz", and a
		' name with no dot gives an empty extension, which comes back as "".
		Return NormalizeExtension(System.IO.Path.GetExtension(fileName))
	End Function

	''' <summary>
	''' Accepts an untyped Array and calls ToString on each element, so an array of any element type
	''' can feed the set; a Nothing array or Nothing element is skipped.
	''' </summary>
	Private Shared Sub AddWmpclExtensionArrayToSet(ByVal target As HashSet(Of String), ByVal arr As Array)
		If arr Is Nothing Then
			Return
		End If
		For Each o As Object In arr
			If o IsNot Nothing Then
				target.Add(NormalizeExtension(o.ToString()))
			End If
		Next
	End Sub

	''' <summary>All catalogued music/picture/video/document/compressed extensions (excludes any "other" definition).</summary>
	Public Shared Function BuildKnownNonOtherUnion() As HashSet(Of String)
		' Normalization plus the OrdinalIgnoreCase comparer makes an extension listed in several
		' categories, or in different casing, collapse to one entry.
		Dim extensions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
		AddWmpclExtensionArrayToSet(extensions, FileDirectoryInfo.arrPictureExtension)
		AddWmpclExtensionArrayToSet(extensions, FileDirectoryInfo.arrAudioExtension)
		AddWmpclExtensionArrayToSet(extensions, FileDirectoryInfo.arrVideoExtension)
		AddWmpclExtensionArrayToSet(extensions, FileDirectoryInfo.arrDocumentExtension)
		AddWmpclExtensionArrayToSet(extensions, FileDirectoryInfo.arrCompressedExtension)
		Return extensions
	End Function

	''' <summary>Union of extensions for selected checkboxes (excluding Other).</summary>
	Public Shared Function BuildSelectedUnion( _
		ByVal includePicture As Boolean, _
		ByVal includeAudio As Boolean, _
		ByVal includeVideo As Boolean, _
		ByVal includeDocument As Boolean, _
		ByVal includeCompressed As Boolean) As HashSet(Of String)
		' Builds a fresh set on each call; when every flag is false the set is empty.
		Dim extensions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
		If includePicture Then
			AddWmpclExtensionArrayToSet(extensions, FileDirectoryInfo.arrPictureExtension)
		End If
		If includeAudio Then
			AddWmpclExtensionArrayToSet(extensions, FileDirectoryInfo.arrAudioExtension)
		End If
		If includeVideo Then
			AddWmpclExtensionArrayToSet(extensions, FileDirectoryInfo.arrVideoExtension)
		End If
		If includeDocument Then
			AddWmpclExtensionArrayToSet(extensions, FileDirectoryInfo.arrDocumentExtension)
		End If
		If includeCompressed Then
			AddWmpclExtensionArrayToSet(extensions, FileDirectoryInfo.arrCompressedExtension)
		End If
		Return extensions
	End Function

	''' <summary>Predicate snapshot for a scan; include all / none, or selected categories and optional Other.</summary>
	Friend NotInheritable Class ScanPredicate

		''' <summary>
		''' Only Create calls the private constructor, and it never sets both flags; when either
		''' flag is true both sets are Nothing and ShouldInclude never reaches them.
		''' </summary>
		Private ReadOnly _allowAll As Boolean
		Private ReadOnly _rejectAll As Boolean
		Private ReadOnly _selected As HashSet(Of String)
		Private ReadOnly _known As HashSet(Of String)
		Private ReadOnly _includeOther As Boolean

		Private Sub New( _
			ByVal allowAll As Boolean, _
			ByVal rejectAll As Boolean, _
			ByVal selected As HashSet(Of String), _
			ByVal known As HashSet(Of String), _
			ByVal includeOther As Boolean)
			_allowAll = allowAll
			_rejectAll = rejectAll
			_selected = selected
			_known = known
			_includeOther = includeOther
		End Sub

		Public Function ShouldInclude(ByVal normalizedExt As String) As Boolean
			If _allowAll Then
				Return True
			End If
			If _rejectAll Then
				Return False
			End If
			' Input is normalized again, so a raw "JPG" or "jpg" matches ".jpg" in the sets.
			Dim ext As String = UndeleteFileTypeScan.NormalizeExtension(normalizedExt)
			' Ticked categories are checked first, so an extension in a ticked category passes
			' whether or not Other is ticked.
			If _selected IsNot Nothing AndAlso _selected.Contains(ext) Then
				Return True
			End If
			' With Picture and Other ticked: an extension listed only under Audio fails, an
			' uncatalogued ".xyz" passes, and a file with no extension passes.
			If _includeOther Then
				If ext.Length = 0 Then
					Return True
				End If
				If _known Is Nothing OrElse Not _known.Contains(ext) Then
					Return True
				End If
			End If
			Return False
		End Function

		Public Shared Function Create( _
			ByVal includePicture As Boolean, _
			ByVal includeAudio As Boolean, _
			ByVal includeVideo As Boolean, _
			ByVal includeDocument As Boolean, _
			ByVal includeCompressed As Boolean, _
			ByVal includeOther As Boolean) As ScanPredicate
			' All six ticked means every file passes without building any extension sets.
			If includePicture AndAlso includeAudio AndAlso includeVideo _
				AndAlso includeDocument AndAlso includeCompressed AndAlso includeOther Then
				Return New ScanPredicate(True, False, Nothing, Nothing, False)
			End If
			If Not includePicture AndAlso Not includeAudio AndAlso Not includeVideo _
				AndAlso Not includeDocument AndAlso Not includeCompressed AndAlso Not includeOther Then
				Return New ScanPredicate(False, True, Nothing, Nothing, False)
			End If
			' The known union is built for every mixed selection, though ShouldInclude reads it
			' only when Other is ticked.
			Dim known As HashSet(Of String) = UndeleteFileTypeScan.BuildKnownNonOtherUnion()
			Dim selected As HashSet(Of String) = UndeleteFileTypeScan.BuildSelectedUnion( _
				includePicture, includeAudio, includeVideo, includeDocument, includeCompressed)
			Return New ScanPredicate(False, False, selected, known, includeOther)
		End Function

	End Class

End Class

End Namespace
