Namespace XMLClasses
	''' <summary>
	''' The most basic shared properties of all XML classes
	''' </summary>
	Public Interface clsBaseIface
		Property ID() As Integer
		''' <summary>
		''' The primary title of the item
		''' </summary>
		''' <value>The name of the item, may not be unique, if so, set it up to display on the child's parent</value>
		Property Title() As String
		''' <summary>
		''' Item is currently unused by story
		''' </summary>
		''' <value>Boolean</value>
		Property Unused() As Boolean
		''' <summary>
		''' Whether an Item is not expected to display to users
		''' </summary>
		''' <value>Boolean</value>
		Property Invisible() As Boolean
		''' <summary>
		''' A CRLF separated string of tags
		''' </summary>
		''' <value>CRLF separated string or one tag</value>
		''' <returns>CRLF separated string or one tag</returns>
		Property Tags() As String
		''' <summary>
		''' The order this item should be sorted for display ro reports
		''' </summary>
		''' <value>Integer</value>
		''' <returns>Integer</returns>
		Property SortOrder() As Integer
		''' <summary>
		''' CRLF Separated string of other EXACT names 'AKA' means 'also known as'
		''' </summary>
		''' <value>CRLF separated string</value>
		''' <returns>CRLF separated string</returns>
		Property AKA() As String

		Property ImageFile() As String
		''' <summary>
		''' short description of Item. InRTF Supported
		''' </summary>
		''' <value>String</value>
		''' <returns>String</returns>
		Property DescText() As String
		Property Notes() As String

		''' <summary>
		''' The interface gives no setter here; names change only through AKA.
		''' </summary>
		ReadOnly Property AKAArray() As String()
		''' <summary>
		''' The interface gives no setter here; tags change only through Tags.
		''' </summary>
		ReadOnly Property SplitTags() As String()

		Function HasNote() As Boolean
		Function PassesTagFilter(ByVal TagFilter As String) As Boolean

		Sub TriggerChangeEvent()
		Sub TriggerSaveEvent()

		Sub Save()

		Function BaseDataAsXML() As String
		Function BaseCreateFromXML(ByVal XMLData As String) As Boolean
		Sub BaseClear()
	End Interface
End Namespace
