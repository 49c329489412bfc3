Imports MedicsRequiredLibrary.RequiredGridControl

Public Class MedicsCellDropdownClass

    Inherits MedicsCellbaseclass

    'sets cell type 
    Public Overrides ReadOnly Property CellType() As MedicsCellTypeEnum
        Get
            Return MedicsCellTypeEnum.Dropdown
        End Get
    End Property
    ''' <summary>
    ''' Key will start with the word "ManagerLists"
    '''    followed by a period and an integer that is a pointer back to the list number in a collection of listboxes.
    '''    After the integer the "." and the name32 of the item to be found in the list.
    '''    Example: ManagerList.7.Hazards or ManagerList.9.AmpuationTypes
    '''    The above example tells the processor to look at the dropdown object froup number 7 for the string hazards
    '''    Example 2: ManagerList.9.AmputationType
    '''    The above example goes to the dropdownobject collection number 9 and looks for AmputationType
    ''' </summary>
    ''' <value>Key string for dropdown selection.</value>
    ''' <remarks>Used when dropdown object needs to be loaded for data entry</remarks>
    Private ListKeyStringPM As String = ""
    ''' <summary>
    ''' Passes straight to the base, so text changes still leave the format flag alone.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' A required dropdown with empty text is unfilled, and BackColor returns Aqua until a value is
    ''' set.
    ''' </summary>
    Public Overrides Function RequiredNeeded() As Boolean
        If Required = True _
             AndAlso Text = "" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The key is stored as given. Nothing here parses or checks the dotted format.
    ''' </summary>
    Public Property ListKey() As String
        Get
            Return ListKeyStringPM
        End Get
        Set(ByVal Value As String)
            ListKeyStringPM = Value
            ' A new key raises the format flag, the same as the base formatting setters.
            SetFormatChanged()
        End Set
    End Property

End Class
