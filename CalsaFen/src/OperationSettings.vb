''' <summary>
''' Plain holder of per-operation settings. Setters store values as given, without checks.
''' </summary>
Friend Class OperationSettings
    ''' <summary>
    ''' Defaults: no execution flags or scope kinds, always available, empty pattern,
    ''' replacement and label, and index -1. Matching starts at Option1 with no include or
    ''' exclude flags, and the item is visible, enabled and checked.
    ''' </summary>
    Private mScope As ExecutionFlags = ExecutionFlags.None
    Private mKinds As ScopeFlags = 0
    Private mMode As Definitions.AvailabilityKind = Definitions.AvailabilityKind.All
    ''' <summary>
    ''' The string fields start as empty strings rather than Nothing, so reads before any set never
    ''' return Nothing. The setters do not check their input, though, so a caller can still store
    ''' Nothing later.
    ''' </summary>
    Private mPattern As String = ""
    Private mReplacement As String = ""
    Private mIndex As Integer = -1
    Private mMatchMode As SearchOptions = SearchOptions.Option1
    Private mIncludes As AddInSupport.CommandFlags2 = AddInSupport.CommandFlags2.None
    Private mExcludes As AddInSupport.CommandFlags2 = AddInSupport.CommandFlags2.None
    Private mLabel As String = ""
    ''' <summary>
    ''' All three FlagGroup bits are combined with Or here. Clearing just one of them later means
    ''' reading Flags, masking out that bit and writing the result back, because the setter replaces
    ''' the whole group.
    ''' </summary>
    Private mFlags As Definitions.FlagGroup = Definitions.FlagGroup.Visible Or Definitions.FlagGroup.Enabled Or Definitions.FlagGroup.Checked
    ''' <summary>
    ''' TargetType has no default and stays Nothing until set.
    ''' </summary>
    Private mTargetType As System.Type

    Friend Property Pattern() As String
        Get
            Return mPattern
        End Get
        Set(ByVal value As String)
            mPattern = value
        End Set
    End Property

    ''' <summary>
    ''' Any integer is stored, including other negative values, so -1 is only the starting value,
    ''' not a guarded sentinel.
    ''' </summary>
    Friend Property Index() As Integer
        Get
            Return mIndex
        End Get
        Set(ByVal value As Integer)
            mIndex = value
        End Set
    End Property

    Friend Property MatchMode() As SearchOptions
        Get
            Return mMatchMode
        End Get
        Set(ByVal value As SearchOptions)
            mMatchMode = value
        End Set
    End Property

    Friend Property Replacement() As String
        Get
            Return mReplacement
        End Get
        Set(ByVal value As String)
            mReplacement = value
        End Set
    End Property

    Friend Property Scope() As ExecutionFlags
        Get
            Return mScope
        End Get
        Set(ByVal value As ExecutionFlags)
            mScope = value
        End Set
    End Property

    Friend Property Kinds() As ScopeFlags
        Get
            Return mKinds
        End Get
        Set(ByVal value As ScopeFlags)
            mKinds = value
        End Set
    End Property

    ''' <summary>
    ''' Includes and Excludes are stored separately and never checked against each other, so the
    ''' same CommandFlags2 bit can end up in both.
    ''' </summary>
    Friend Property Includes() As AddInSupport.CommandFlags2
        Get
            Return mIncludes
        End Get
        Set(ByVal value As AddInSupport.CommandFlags2)
            mIncludes = value
        End Set
    End Property

    Friend Property Excludes() As AddInSupport.CommandFlags2
        Get
            Return mExcludes
        End Get
        Set(ByVal value As AddInSupport.CommandFlags2)
            mExcludes = value
        End Set
    End Property

    ''' <summary>
    ''' The setter overwrites the entire flag set. If a caller passes a value without Visible,
    ''' Enabled or Checked, those default bits are lost.
    ''' </summary>
    Friend Property Flags() As Definitions.FlagGroup
        Get
            Return mFlags
        End Get
        Set(ByVal value As Definitions.FlagGroup)
            mFlags = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing stays a valid value even after a set, because the setter accepts Nothing like any
    ''' other Type.
    ''' </summary>
    Friend Property TargetType() As System.Type
        Get
            Return mTargetType
        End Get
        Set(ByVal value As System.Type)
            mTargetType = value
        End Set
    End Property

    Friend Property Mode() As Definitions.AvailabilityKind
        Get
            Return mMode
        End Get
        Set(ByVal value As Definitions.AvailabilityKind)
            mMode = value
        End Set
    End Property

    Friend Property Label() As String
        Get
            Return mLabel
        End Get
        Set(ByVal value As String)
            mLabel = value
        End Set
    End Property
End Class
