Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("LibLorbeto.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  The markup tags that StripMarkupFormatting removes, one a line.
        '''</summary>
        Friend ReadOnly Property MarkupKeywords() As String
            Get
                Return ResourceManager.GetString("MarkupKeywords")
            End Get
        End Property

        '''<summary>
        '''  RTF destination control words whose text is dropped, one a line.
        '''</summary>
        Friend ReadOnly Property RTFKeywords() As String
            Get
                Return ResourceManager.GetString("RTFKeywords")
            End Get
        End Property

        '''<summary>
        '''  RTF control words that stand for characters: word,code[,code...], one a line.
        '''</summary>
        Friend ReadOnly Property RTFSpecialChar() As String
            Get
                Return ResourceManager.GetString("RTFSpecialChar")
            End Get
        End Property

        '''<summary>
        '''  RTF control words that become markup tags, one a line.
        '''</summary>
        Friend ReadOnly Property RTFFormattingTags() As String
            Get
                Return ResourceManager.GetString("RTFFormattingTags")
            End Get
        End Property
    End Module
End Namespace
