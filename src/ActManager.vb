#Region "Enumerations"
Public Enum enumNames
    ContactDetailView
    ContactDetailToolBar
    ContactListView
    ContactListToolBar
    GroupDetailView
    GroupDetailToolBar
    GroupListView
    GroupListToolBar
    CompanyDetailView
    CompanyDetailToolBar
    CompanyListView
    CompanyListToolBar
    OpportunityToolBar
    OpportunityView
    TaskView
    TaskToolBar
    CalendarView
    CalendarToolBar
    CockpitToolBar
End Enum
Public Enum enumPath
    Attachments
    Backup
    Layouts
    Queries
    Reports
    Templates
    PAD
    InstallPath
End Enum
Public Enum enumActElementType
    Notes
    Histories
    Activities
    Opportunities
    Contacts
    Groups
    Companies
    SecondaryContacts
    Documents
End Enum
Public Enum enumActVersion
    German
    US
    Dutch
    French
    Spanish
End Enum
Public Enum enumViewMode
    Contacts
    Companies
    Groups
End Enum
#End Region
