''' <summary>
''' Plain holder with no checks in any setter. Fields never set keep their type defaults: 0 for IDs,
''' Nothing for strings and Date.MinValue for dates. Callers cannot tell a missing value from a real
''' zero.
''' </summary>
Public Class EmployeeInfo
    ''' <summary>
    ''' Each of the 19 fields backs exactly one read-write property below, matched by name apart
    ''' from case and the leading underscore. FullName, Region and Territory are the only properties
    ''' with no field of their own.
    ''' </summary>
    Private _employeeID As Integer
    ''' <summary>
    ''' _territoryID is kept only as a number. The Territory property below never reads it, so
    ''' setting TerritoryID to, say, 12 leaves Territory returning the same empty string as before.
    ''' </summary>
    Private _territoryID As Integer
    Private _userName As String
    Private _password As String
    Private _firstName As String
    ''' <summary>
    ''' _middleInitial is a String, not a Char, so nothing limits it to one letter. A value such as
    ''' "J." or "" passes unchanged into FullName, and "" still leaves the two separating spaces in
    ''' place.
    ''' </summary>
    Private _middleInitial As String
    Private _lastName As String
    Private _phoneNumber As String
    ''' <summary>
    ''' A Date carries a time of day as well as a day. A HireDate set with a time part keeps it, so
    ''' an equality test against a date-only value on the same day comes out False.
    ''' </summary>
    Private _hireDate As Date
    ''' <summary>
    ''' _hourlyRate is Decimal, so 0.1D + 0.2D gives exactly 0.3. Nothing in the class rounds it to
    ''' cents or limits its scale.
    ''' </summary>
    Private _hourlyRate As Decimal
    Private _companyID As Integer
    ''' <summary>
    ''' _userID sits beside _employeeID as a separate number. The class never compares the two or
    ''' derives one from the other, so both must be set by the code that fills the object.
    ''' </summary>
    Private _userID As Integer
    ''' <summary>
    ''' _managerEmployeeID holds only a number, not an EmployeeInfo. Reaching the manager's own
    ''' record therefore takes a separate lookup by this ID outside the class.
    ''' </summary>
    Private _managerEmployeeID As Integer
    Private _title As String
    ''' <summary>
    ''' The audit fields _createdByID, _createDate, _lastModifiedDate and _modifiedByID change only
    ''' through their own setters. Setting any other property stamps no date or user ID on them.
    ''' </summary>
    Private _createdByID As Integer
    Private _createDate As Date
    Private _lastModifiedDate As Date
    Private _modifiedByID As Integer
    ''' <summary>
    ''' _CurrencyTypeID is capitalised unlike its neighbours. Because VB names ignore case, a second
    ''' field spelled _currencyTypeID in this class would be a duplicate declaration and would not
    ''' compile.
    ''' </summary>
    Private _CurrencyTypeID As Integer

    ''' <summary>
    ''' EmployeeInfo is a class, so two variables that point at one instance share it. A setter
    ''' called through one is seen through the other; copying each property into a new instance is
    ''' needed to change one without the other.
    ''' </summary>
    Public Property EmployeeID() As Integer
        Get
            Return _employeeID
        End Get
        Set(ByVal Value As Integer)
            _employeeID = Value
        End Set
    End Property

    Public Property TerritoryID() As Integer
        Get
            Return _territoryID
        End Get
        Set(ByVal Value As Integer)
            _territoryID = Value
        End Set
    End Property

    ''' <summary>
    ''' UserName is stored exactly as passed, with its letter case and any leading or trailing
    ''' spaces kept. Any comparison that should ignore those differences has to be done by the
    ''' reader.
    ''' </summary>
    Public Property UserName() As String
        Get
            Return _userName
        End Get
        Set(ByVal Value As String)
            _userName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _password
        End Get
        Set(ByVal Value As String)
            _password = Value
        End Set
    End Property

    ''' <summary>
    ''' FullName reads the name fields on every call rather than caching a result. After FirstName
    ''' is set again, the next FullName read already shows the new value.
    ''' </summary>
    Public Property FirstName() As String
        Get
            Return _firstName
        End Get
        Set(ByVal Value As String)
            _firstName = Value
        End Set
    End Property

    Public Property MiddleInitial() As String
        Get
            Return _middleInitial
        End Get
        Set(ByVal Value As String)
            _middleInitial = Value
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return _lastName
        End Get
        Set(ByVal Value As String)
            _lastName = Value
        End Set
    End Property

    Public Property PhoneNumber() As String
        Get
            Return _phoneNumber
        End Get
        Set(ByVal Value As String)
            _phoneNumber = Value
        End Set
    End Property

    Public Property HireDate() As Date
        Get
            Return _hireDate
        End Get
        Set(ByVal Value As Date)
            _hireDate = Value
        End Set
    End Property

    Public Property HourlyRate() As Decimal
        Get
            Return _hourlyRate
        End Get
        Set(ByVal Value As Decimal)
            _hourlyRate = Value
        End Set
    End Property

    Public Property CompanyID() As Integer
        Get
            Return _companyID
        End Get
        Set(ByVal Value As Integer)
            _companyID = Value
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return _userID
        End Get
        Set(ByVal Value As Integer)
            _userID = Value
        End Set
    End Property

    ''' <summary>
    ''' ManagerEmployeeID and EmployeeID are independent numbers. Nothing here prevents both from
    ''' holding the same value.
    ''' </summary>
    Public Property ManagerEmployeeID() As Integer
        Get
            Return _managerEmployeeID
        End Get
        Set(ByVal Value As Integer)
            _managerEmployeeID = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

    Public Property CreatedByID() As Integer
        Get
            Return _createdByID
        End Get
        Set(ByVal Value As Integer)
            _createdByID = Value
        End Set
    End Property

    ''' <summary>
    ''' CreateDate and LastModifiedDate are set separately, and nothing here keeps CreateDate
    ''' earlier than or equal to LastModifiedDate.
    ''' </summary>
    Public Property CreateDate() As Date
        Get
            Return _createDate
        End Get
        Set(ByVal Value As Date)
            _createDate = Value
        End Set
    End Property

    Public Property LastModifiedDate() As Date
        Get
            Return _lastModifiedDate
        End Get
        Set(ByVal Value As Date)
            _lastModifiedDate = Value
        End Set
    End Property

    Public Property ModifiedByID() As Integer
        Get
            Return _modifiedByID
        End Get
        Set(ByVal Value As Integer)
            _modifiedByID = Value
        End Set
    End Property
    ''' <summary>
    ''' CurrencyTypeID is only a number, with no CurrencyTypesInfo attached. Showing its text such
    ''' as "EUR - Euro" needs a match against CurrencyTypesInfo.CurrencyTypeID made outside these
    ''' classes.
    ''' </summary>
    Public Property CurrencyTypeID() As Integer
        Get
            Return _CurrencyTypeID
        End Get
        Set(ByVal Value As Integer)
            _CurrencyTypeID = Value
        End Set
    End Property

    ''' <summary>
    ''' On a fresh instance all three name fields are Nothing, so FullName returns a string of two
    ''' spaces rather than Nothing or "". A blank test on it needs Trim first.
    ''' </summary>
    Public ReadOnly Property FullName() As String
        Get
            ' The three parts are always joined with single spaces, even when one is empty. VB's &
            ' treats Nothing as an empty string, so first "A", middle "" and last "B" give "A  B"
            ' with two spaces. _FirstName and the other names here reach the lower-case fields
            ' because VB identifiers ignore case.
            Return _FirstName & " " & _MiddleInitial & " " & _LastName
        End Get
    End Property

    ''' <summary>
    ''' Region has no setter and returns a fixed empty string on every read, whatever other fields
    ''' hold.
    ''' </summary>
    Public ReadOnly Property Region() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Territory also returns "". In VB, Territory = Nothing is True, because string comparison
    ''' treats Nothing as "", while Territory Is Nothing is False. The two tests give different
    ''' answers here.
    ''' </summary>
    Public ReadOnly Property Territory() As String
        Get
            Return ""
        End Get
    End Property

End Class

''' <summary>
''' Holds one project. ProjectName reads and writes _project; there is no field of that name.
''' </summary>
Public Class ProjectInfo
    ''' <summary>
    ''' Each of the ten fields backs one read-write property below. ProjectName is the only property
    ''' whose name differs from its field's.
    ''' </summary>
    Private _projectID As Integer
    Private _costCenterID As Integer
    Private _project As String
    Private _CompanyID As Integer
    Private _createdByID As Integer
    Private _Description As String
    ''' <summary>
    ''' _ClientID is a bare number, and ProjectInfo holds no ClientsInfo. A client's name or address
    ''' has to be looked up elsewhere by this ID.
    ''' </summary>
    Private _ClientID As Integer
    Private _createDate As Date
    Private _lastModifiedDate As Date
    Private _modifiedByID As Integer

    ''' <summary>
    ''' ProjectInfo setters, this one included, store any Integer without checks, so 0 and negative
    ''' IDs are kept as given.
    ''' </summary>
    Public Property ProjectID() As Integer
        Get
            Return _projectID
        End Get
        Set(ByVal Value As Integer)
            _projectID = Value
        End Set
    End Property

    ''' <summary>
    ''' CostCenterID is stored beside ProjectID and CompanyID. No code here ties it to either of
    ''' them.
    ''' </summary>
    Public Property CostCenterID() As Integer
        Get
            Return _costCenterID
        End Get
        Set(ByVal Value As Integer)
            _costCenterID = Value
        End Set
    End Property

    Public Property ProjectName() As String
        Get
            Return _project
        End Get
        Set(ByVal Value As String)
            _project = Value
        End Set
    End Property


    Public Property CompanyID() As Integer
        Get
            Return _CompanyID
        End Get
        Set(ByVal Value As Integer)
            ' _companyID and _CompanyID are the same field, because VB identifiers ignore case.
            ' Renaming one spelling renames both.
            _companyID = Value
        End Set
    End Property

    Public Property CreatedByID() As Integer
        Get
            Return _createdByID
        End Get
        Set(ByVal Value As Integer)
            _createdByID = Value
        End Set
    End Property

    ''' <summary>
    ''' On a new instance Description is Nothing. Calling .Length on it throws
    ''' NullReferenceException, while Len(Description) returns 0.
    ''' </summary>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property ClientID() As Integer
        Get
            Return _ClientID
        End Get
        Set(ByVal Value As Integer)
            _ClientID = Value
        End Set
    End Property

    ''' <summary>
    ''' CreateDate and LastModifiedDate start at Date.MinValue and are set independently. Nothing
    ''' keeps one earlier than the other.
    ''' </summary>
    Public Property CreateDate() As Date
        Get
            Return _createDate
        End Get
        Set(ByVal Value As Date)
            _createDate = Value
        End Set
    End Property

    Public Property LastModifiedDate() As Date
        Get
            Return _lastModifiedDate
        End Get
        Set(ByVal Value As Date)
            _lastModifiedDate = Value
        End Set
    End Property

    Public Property ModifiedByID() As Integer
        Get
            Return _modifiedByID
        End Get
        Set(ByVal Value As Integer)
            _modifiedByID = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds one expense category. ExpenseCategoryName is backed by _expenseCategory. Rate and
''' Calculated are stored side by side, but nothing here links one to the other.
''' </summary>
Public Class ExpenseCategoryInfo
    ''' <summary>
    ''' Each of the twelve fields backs one read-write property with the same name, except
    ''' ExpenseCategoryName, which maps to _expenseCategory.
    ''' </summary>
    Private _expenseCategoryID As Integer
    Private _expenseCategory As String
    ''' <summary>
    ''' _orderID is only stored. This class neither sorts by it nor checks that it is unique, so two
    ''' categories may hold the same OrderID.
    ''' </summary>
    Private _orderID As Integer
    Private _companyID As Integer
    Private _createdByID As Integer
    ''' <summary>
    ''' _expenseCategoryTypeID is a plain number, and no value range or list of allowed values is
    ''' enforced here.
    ''' </summary>
    Private _expenseCategoryTypeID As Integer
    ''' <summary>
    ''' _rate is Decimal, so a rate of 0.55 is held exactly. A Double holds the nearest binary value
    ''' instead, as with the Calc* fields on ExpenseItemsInfo.
    ''' </summary>
    Private _rate As Decimal
    Private _description As String
    Private _createDate As Date
    Private _lastModifiedDate As Date
    Private _modifiedByID As Integer
    ''' <summary>
    ''' _calculated defaults to False, so a category read before Calculated is set reports False
    ''' whatever Rate holds.
    ''' </summary>
    Private _calculated As Boolean

    Public Property ExpenseCategoryID() As Integer
        Get
            Return _expenseCategoryID
        End Get
        Set(ByVal Value As Integer)
            _expenseCategoryID = Value
        End Set
    End Property

    ''' <summary>
    ''' ExpenseCategoryName reads and writes _expenseCategory directly. The text is stored as given,
    ''' without trimming.
    ''' </summary>
    Public Property ExpenseCategoryName() As String
        Get
            Return _expenseCategory
        End Get
        Set(ByVal Value As String)
            _expenseCategory = Value
        End Set
    End Property

    Public Property OrderID() As Integer
        Get
            Return _orderID
        End Get
        Set(ByVal Value As Integer)
            _orderID = Value
        End Set
    End Property

    Public Property CompanyID() As Integer
        Get
            Return _companyID
        End Get
        Set(ByVal Value As Integer)
            _companyID = Value
        End Set
    End Property

    Public Property CreatedByID() As Integer
        Get
            Return _createdByID
        End Get
        Set(ByVal Value As Integer)
            _createdByID = Value
        End Set
    End Property

    Public Property ExpenseCategoryTypeID() As Integer
        Get
            Return _expenseCategoryTypeID
        End Get
        Set(ByVal Value As Integer)
            _expenseCategoryTypeID = Value
        End Set
    End Property

    ''' <summary>
    ''' Rate accepts any Decimal, including 0 and negative values, without a check.
    ''' </summary>
    Public Property Rate() As Decimal
        Get
            Return _rate
        End Get
        Set(ByVal Value As Decimal)
            _rate = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Public Property CreateDate() As Date
        Get
            Return _createDate
        End Get
        Set(ByVal Value As Date)
            _createDate = Value
        End Set
    End Property

    Public Property LastModifiedDate() As Date
        Get
            Return _lastModifiedDate
        End Get
        Set(ByVal Value As Date)
            _lastModifiedDate = Value
        End Set
    End Property

    Public Property ModifiedByID() As Integer
        Get
            Return _modifiedByID
        End Get
        Set(ByVal Value As Integer)
            _modifiedByID = Value
        End Set
    End Property
    ''' <summary>
    ''' Calculated is a plain flag. Setting it does not change Rate, and setting Rate does not
    ''' change it.
    ''' </summary>
    Public Property Calculated() As Boolean
        Get
            Return _calculated
        End Get
        Set(ByVal Value As Boolean)
            _calculated = Value
        End Set
    End Property

End Class

''' <summary>
''' Holds one client with its address and contact fields, all stored as given. The street, city,
''' region, postal code, country and unit strings are never combined or checked here.
''' </summary>
Public Class ClientsInfo
    ''' <summary>
    ''' Each of the 18 fields backs one read-write property of matching name.
    ''' </summary>
    Private _clientID As Integer
    Private _clientName As String
    Private _street As String
    Private _city As String
    Private _region As String
    ''' <summary>
    ''' _postalCode is a String, so a code such as "01234" keeps its leading zero, which an Integer
    ''' would drop to 1234.
    ''' </summary>
    Private _postalCode As String
    Private _country As String
    Private _unit As String
    ''' <summary>
    ''' _telephone is free text, with no format or digit check.
    ''' </summary>
    Private _telephone As String
    ''' <summary>
    ''' _affiliateId ends in a lower-case "d", unlike the other ID fields, and its property keeps
    ''' the spelling AffiliateId. Since VB ignores case, caller code written as AffiliateID still
    ''' reaches it.
    ''' </summary>
    Private _affiliateId As Integer
    ''' <summary>
    ''' _ClientContact is a single string, so any structure of name, phone or email inside it is not
    ''' split out here.
    ''' </summary>
    Private _ClientContact As String
    ''' <summary>
    ''' _EmailFormatID and _AttachmentTypeID are bare numbers, and no list of allowed values is
    ''' checked in this class.
    ''' </summary>
    Private _EmailFormatID As Integer
    Private _AttachmentTypeID As Integer
    Private _createdByID As Integer
    Private _createDate As Date
    Private _title As String
    Private _lastModifiedDate As Date
    Private _modifiedByID As Integer

    Public Property ClientID() As Integer
        Get
            Return _clientID
        End Get
        Set(ByVal Value As Integer)
            _clientID = Value
        End Set
    End Property

    Public Property ClientName() As String
        Get
            Return _clientName
        End Get
        Set(ByVal Value As String)
            _clientName = Value
        End Set
    End Property

    Public Property Street() As String
        Get
            Return _street
        End Get
        Set(ByVal Value As String)
            _street = Value
        End Set
    End Property

    Public Property City() As String
        Get
            Return _city
        End Get
        Set(ByVal Value As String)
            _city = Value
        End Set
    End Property

    ''' <summary>
    ''' ClientsInfo.Region is a stored read-write string, unlike EmployeeInfo.Region, which has no
    ''' setter and always returns "".
    ''' </summary>
    Public Property Region() As String
        Get
            Return _region
        End Get
        Set(ByVal Value As String)
            _region = Value
        End Set
    End Property

    Public Property PostalCode() As String
        Get
            Return _postalCode
        End Get
        Set(ByVal Value As String)
            _postalCode = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return _country
        End Get
        Set(ByVal Value As String)
            _country = Value
        End Set
    End Property

    Public Property Unit() As String
        Get
            Return _unit
        End Get
        Set(ByVal Value As String)
            _unit = Value
        End Set
    End Property

    Public Property Telephone() As String
        Get
            Return _telephone
        End Get
        Set(ByVal Value As String)
            _telephone = Value
        End Set
    End Property

    Public Property AffiliateId() As Integer
        Get
            Return _affiliateId
        End Get
        Set(ByVal Value As Integer)
            _affiliateId = Value
        End Set
    End Property

    Public Property ClientContact() As String
        Get
            Return _ClientContact
        End Get
        Set(ByVal Value As String)
            _ClientContact = Value
        End Set
    End Property

    Public Property CreatedByID() As Integer
        Get
            Return _createdByID
        End Get
        Set(ByVal Value As Integer)
            _createdByID = Value
        End Set
    End Property

    Public Property CreateDate() As Date
        Get
            Return _createDate
        End Get
        Set(ByVal Value As Date)
            _createDate = Value
        End Set
    End Property

    Public Property EmailFormatID() As Integer
        Get
            Return _EmailFormatID
        End Get
        Set(ByVal Value As Integer)
            _EmailFormatID = Value
        End Set
    End Property

    Public Property AttachmentTypeID() As Integer
        Get
            Return _AttachmentTypeID
        End Get
        Set(ByVal Value As Integer)
            _AttachmentTypeID = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            ' _Title resolves to the _title field declared above, since case does not matter in VB
            ' names.
            Return _Title
        End Get
        Set(ByVal Value As String)
            _Title = Value
        End Set
    End Property

    Public Property LastModifiedDate() As Date
        Get
            Return _lastModifiedDate
        End Get
        Set(ByVal Value As Date)
            _lastModifiedDate = Value
        End Set
    End Property

    Public Property ModifiedByID() As Integer
        Get
            Return _modifiedByID
        End Get
        Set(ByVal Value As Integer)
            _modifiedByID = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds one line of an expense report. ExpenseReportID and ExpenseCategoryID are kept as plain
''' numbers, and nothing here checks that they point at existing rows.
''' </summary>
Public Class ExpenseItemsInfo
    ''' <summary>
    ''' Each of the 30 fields backs one read-write property of matching name. None of the setters
    ''' checks or adjusts its value.
    ''' </summary>
    Private _expenseReportItemID As Integer
    Private _expenseReportID As Integer
    Private _expenseCategoryID As Integer
    ''' <summary>
    ''' _receiptProvidedInd defaults to False, so a new item reads as having no receipt until it is
    ''' set. RecieptSerialNumber is separate and can hold text while this flag is still False.
    ''' </summary>
    Private _receiptProvidedInd As Boolean
    ''' <summary>
    ''' Amount is Decimal while the Calc* values below are Double. Moving a value between the two
    ''' means a conversion, and the last digits can shift.
    ''' </summary>
    Private _amount As Decimal
    Private _description As String
    Private _createDate As Date
    ''' <summary>
    ''' _ApprovalStatusID and _ApprovedByID are set independently of each other and of ApprovalDate.
    ''' A status can change while ApprovedByID stays 0.
    ''' </summary>
    Private _ApprovalStatusID As Integer
    Private _ApprovedByID As Integer
    Private _LastModifiedDate As Date
    ''' <summary>
    ''' This class names the last editor LastModifiedByID, while the other classes in the file use
    ''' ModifiedByID. Code that copies audit values between them must map the two names by hand.
    ''' </summary>
    Private _LastModifiedByID As Integer
    Private _ExpenseItemSourceID As Integer
    ''' <summary>
    ''' _RecieptSerialNumber is text, so leading zeros and letters are kept as given.
    ''' </summary>
    Private _RecieptSerialNumber As String
    ''' <summary>
    ''' _TransactionDate is separate from _createDate. An item entered today for an earlier purchase
    ''' keeps both dates, and nothing compares them.
    ''' </summary>
    Private _TransactionDate As Date
    ''' <summary>
    ''' ApprovalDate stays at Date.MinValue until it is set. Readers must check ApprovalStatusID or
    ''' test for that default rather than trust the date alone.
    ''' </summary>
    Private _ApprovalDate As Date
    ''' <summary>
    ''' _Billable defaults to False. ClientID and ProjectID are stored whatever Billable holds, and
    ''' no rule links them.
    ''' </summary>
    Private _Billable As Boolean
    ''' <summary>
    ''' Amount is a bare Decimal, and the currency it is in is held only in this ID. Nothing here
    ''' compares it with the employee's CurrencyTypeID.
    ''' </summary>
    Private _CurrencyTypeID As Integer
    Private _PaymentMethodID As Integer
    Private _BusinessReason As String
    Private _LocationID As Integer
    ''' <summary>
    ''' _ReviewFlag defaults to False, and no other property sets or clears it.
    ''' </summary>
    Private _ReviewFlag As Boolean
    ''' <summary>
    ''' The four Calc* values are stored independently. Amount is never derived from them in this
    ''' class, so changing one does not update another.
    ''' </summary>
    Private _CalcRate As Double
    ''' <summary>
    ''' As Doubles, 0.1 times 3 gives 0.30000000000000004, while the Decimal product 0.1D * 3D is
    ''' exactly 0.3. This difference shows up when Calc* values are combined and then compared with
    ''' Amount.
    ''' </summary>
    Private _CalcUnits As Double
    ''' <summary>
    ''' CalcUnits is not computed from CalcStart and CalcEnd. With CalcStart 100 and CalcEnd 150,
    ''' CalcUnits keeps whatever was last set rather than 50, and nothing checks that CalcEnd is not
    ''' below CalcStart.
    ''' </summary>
    Private _CalcStart As Double
    Private _CalcEnd As Double
    Private _VendorName As String
    ''' <summary>
    ''' Location and Attendees are free text kept next to LocationID. Nothing here keeps the text
    ''' and the ID in step.
    ''' </summary>
    Private _Location As String
    Private _Attendees As String
    Private _ClientID As Integer
    ''' <summary>
    ''' _ClientID and _ProjectID are set separately. Nothing here checks that the chosen project's
    ''' ProjectInfo.ClientID matches this ClientID.
    ''' </summary>
    Private _ProjectID As Integer

    Public Property ExpenseReportItemID() As Integer
        Get
            Return _expenseReportItemID
        End Get
        Set(ByVal Value As Integer)
            _expenseReportItemID = Value
        End Set
    End Property

    Public Property ExpenseReportID() As Integer
        Get
            Return _expenseReportID
        End Get
        Set(ByVal Value As Integer)
            _expenseReportID = Value
        End Set
    End Property

    Public Property ExpenseCategoryID() As Integer
        Get
            Return _expenseCategoryID
        End Get
        Set(ByVal Value As Integer)
            _expenseCategoryID = Value
        End Set
    End Property

    Public Property ReceiptProvidedInd() As Boolean
        Get
            Return _receiptProvidedInd
        End Get
        Set(ByVal Value As Boolean)
            _receiptProvidedInd = Value
        End Set
    End Property

    ''' <summary>
    ''' Amount takes any Decimal, including zero and negative values, without a check.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Return _amount
        End Get
        Set(ByVal Value As Decimal)
            _amount = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Public Property CreateDate() As Date
        Get
            Return _createDate
        End Get
        Set(ByVal Value As Date)
            _createDate = Value
        End Set
    End Property

    Public Property ApprovalStatusID() As Integer
        Get
            Return _ApprovalStatusID
        End Get
        Set(ByVal Value As Integer)
            _ApprovalStatusID = Value
        End Set
    End Property

    Public Property ApprovedByID() As Integer
        Get
            Return _ApprovedByID
        End Get
        Set(ByVal Value As Integer)
            _ApprovedByID = Value
        End Set
    End Property

    Public Property LastModifiedDate() As Date
        Get
            Return _LastModifiedDate
        End Get
        Set(ByVal Value As Date)
            _LastModifiedDate = Value
        End Set
    End Property

    Public Property LastModifiedByID() As Integer
        Get
            Return _LastModifiedByID
        End Get
        Set(ByVal Value As Integer)
            _LastModifiedByID = Value
        End Set
    End Property

    Public Property ExpenseItemSourceID() As Integer
        Get
            Return _ExpenseItemSourceID
        End Get
        Set(ByVal Value As Integer)
            _ExpenseItemSourceID = Value
        End Set
    End Property

    Public Property RecieptSerialNumber() As String
        Get
            Return _RecieptSerialNumber
        End Get
        Set(ByVal Value As String)
            _RecieptSerialNumber = Value
        End Set
    End Property

    Public Property TransactionDate() As Date
        Get
            Return _TransactionDate
        End Get
        Set(ByVal Value As Date)
            _TransactionDate = Value
        End Set
    End Property

    Public Property ApprovalDate() As Date
        Get
            Return _ApprovalDate
        End Get
        Set(ByVal Value As Date)
            _ApprovalDate = Value
        End Set
    End Property

    Public Property Billable() As Boolean
        Get
            Return _Billable
        End Get
        Set(ByVal Value As Boolean)
            _Billable = Value
        End Set
    End Property

    Public Property CurrencyTypeID() As Integer
        Get
            Return _CurrencyTypeID
        End Get
        Set(ByVal Value As Integer)
            _CurrencyTypeID = Value
        End Set
    End Property

    Public Property PaymentMethodID() As Integer
        Get
            Return _PaymentMethodID
        End Get
        Set(ByVal Value As Integer)
            _PaymentMethodID = Value
        End Set
    End Property

    Public Property BusinessReason() As String
        Get
            Return _BusinessReason
        End Get
        Set(ByVal Value As String)
            _BusinessReason = Value
        End Set
    End Property

    Public Property LocationID() As Integer
        Get
            Return _LocationID
        End Get
        Set(ByVal Value As Integer)
            _LocationID = Value
        End Set
    End Property

    Public Property ReviewFlag() As Boolean
        Get
            Return _ReviewFlag
        End Get
        Set(ByVal Value As Boolean)
            _ReviewFlag = Value
        End Set
    End Property

    Public Property CalcRate() As Double
        Get
            Return _CalcRate
        End Get
        Set(ByVal Value As Double)
            _CalcRate = Value
        End Set
    End Property

    Public Property CalcUnits() As Double
        Get
            Return _CalcUnits
        End Get
        Set(ByVal Value As Double)
            _CalcUnits = Value
        End Set
    End Property

    Public Property CalcStart() As Double
        Get
            Return _CalcStart
        End Get
        Set(ByVal Value As Double)
            _CalcStart = Value
        End Set
    End Property

    Public Property CalcEnd() As Double
        Get
            Return _CalcEnd
        End Get
        Set(ByVal Value As Double)
            _CalcEnd = Value
        End Set
    End Property

    ''' <summary>
    ''' VendorName is free text with no lookup ID beside it, so the same vendor can appear under
    ''' different spellings.
    ''' </summary>
    Public Property VendorName() As String
        Get
            Return _VendorName
        End Get
        Set(ByVal Value As String)
            _VendorName = Value
        End Set
    End Property

    Public Property Location() As String
        Get
            Return _Location
        End Get
        Set(ByVal Value As String)
            _Location = Value
        End Set
    End Property

    ''' <summary>
    ''' Attendees is one string, not a list of AttendeesInfo, and this class fixes no separator for
    ''' several names.
    ''' </summary>
    Public Property Attendees() As String
        Get
            Return _Attendees
        End Get
        Set(ByVal Value As String)
            _Attendees = Value
        End Set
    End Property

    Public Property ClientID() As Integer
        Get
            Return _ClientID
        End Get
        Set(ByVal Value As Integer)
            _ClientID = Value
        End Set
    End Property

    Public Property ProjectID() As Integer
        Get
            Return _ProjectID
        End Get
        Set(ByVal Value As Integer)
            _ProjectID = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds one attendee. The [Shared] and Remember flags are stored only; this class applies no rule
''' to them.
''' </summary>
Public Class AttendeesInfo
    ''' <summary>
    ''' Each of the ten fields backs one read-write property. CompanyName is the one whose name
    ''' differs from its field's.
    ''' </summary>
    Private _attendeeID As Integer
    Private _name As String
    Private _title As String
    ''' <summary>
    ''' _company is exposed as CompanyName. A search for a property called Company finds none.
    ''' </summary>
    Private _company As String
    Private _shared As Boolean
    ''' <summary>
    ''' _remember and _shared both default to False, so a new attendee reads as neither shared nor
    ''' remembered until set.
    ''' </summary>
    Private _remember As Boolean
    Private _createdByID As Integer
    Private _createDate As Date
    Private _lastModifiedDate As Date
    Private _modifiedByID As Integer

    Public Property AttendeeID() As Integer
        Get
            Return _attendeeID
        End Get
        Set(ByVal Value As Integer)
            _attendeeID = Value
        End Set
    End Property

    ''' <summary>
    ''' Name is stored as given. Two attendees with the same Name are not merged or rejected here.
    ''' </summary>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            Return _company
        End Get
        Set(ByVal Value As String)
            _company = Value
        End Set
    End Property

    ''' <summary>
    ''' The brackets are needed because Shared is a VB keyword. Without them this declaration does
    ''' not compile.
    ''' </summary>
    Public Property [Shared]() As Boolean
        Get
            Return _shared
        End Get
        Set(ByVal Value As Boolean)
            _shared = Value
        End Set
    End Property

    Public Property Remember() As Boolean
        Get
            Return _remember
        End Get
        Set(ByVal Value As Boolean)
            _remember = Value
        End Set
    End Property

    Public Property CreatedByID() As Integer
        Get
            Return _createdByID
        End Get
        Set(ByVal Value As Integer)
            _createdByID = Value
        End Set
    End Property

    Public Property CreateDate() As Date
        Get
            Return _createDate
        End Get
        Set(ByVal Value As Date)
            _createDate = Value
        End Set
    End Property

    Public Property LastModifiedDate() As Date
        Get
            Return _lastModifiedDate
        End Get
        Set(ByVal Value As Date)
            _lastModifiedDate = Value
        End Set
    End Property

    Public Property ModifiedByID() As Integer
        Get
            Return _modifiedByID
        End Get
        Set(ByVal Value As Integer)
            _modifiedByID = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds one location. CountryID is a number while City and Region are text; none of them are
''' checked against each other.
''' </summary>
Public Class LocationInfo
    ''' <summary>
    ''' Each of the eleven fields backs one read-write property, with the same Shared, Remember and
    ''' audit layout as AttendeesInfo.
    ''' </summary>
    Private _locationID As Integer
    Private _name As String
    Private _city As String
    Private _region As String
    ''' <summary>
    ''' _countryID is a number, whereas ClientsInfo and CompanyInfo keep Country as text. Moving a
    ''' country between them needs a lookup that these classes do not provide.
    ''' </summary>
    Private _countryID As Integer
    Private _shared As Boolean
    Private _remember As Boolean
    Private _createdByID As Integer
    Private _createDate As Date
    Private _lastModifiedDate As Date
    Private _modifiedByID As Integer

    Public Property LocationID() As Integer
        Get
            Return _locationID
        End Get
        Set(ByVal Value As Integer)
            _locationID = Value
        End Set
    End Property

    ''' <summary>
    ''' Name, City and Region are all free text, and none is required to be non-empty.
    ''' </summary>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property City() As String
        Get
            Return _city
        End Get
        Set(ByVal Value As String)
            _city = Value
        End Set
    End Property

    Public Property Region() As String
        Get
            Return _region
        End Get
        Set(ByVal Value As String)
            _region = Value
        End Set
    End Property

    Public Property CountryID() As Integer
        Get
            Return _countryID
        End Get
        Set(ByVal Value As Integer)
            _countryID = Value
        End Set
    End Property

    ''' <summary>
    ''' Bracketed for the same reason as AttendeesInfo.[Shared]: Shared is a reserved word.
    ''' </summary>
    Public Property [Shared]() As Boolean
        Get
            Return _shared
        End Get
        Set(ByVal Value As Boolean)
            _shared = Value
        End Set
    End Property

    Public Property Remember() As Boolean
        Get
            Return _remember
        End Get
        Set(ByVal Value As Boolean)
            _remember = Value
        End Set
    End Property

    Public Property CreatedByID() As Integer
        Get
            Return _createdByID
        End Get
        Set(ByVal Value As Integer)
            _createdByID = Value
        End Set
    End Property

    Public Property CreateDate() As Date
        Get
            Return _createDate
        End Get
        Set(ByVal Value As Date)
            _createDate = Value
        End Set
    End Property

    Public Property LastModifiedDate() As Date
        Get
            Return _lastModifiedDate
        End Get
        Set(ByVal Value As Date)
            _lastModifiedDate = Value
        End Set
    End Property

    Public Property ModifiedByID() As Integer
        Get
            Return _modifiedByID
        End Get
        Set(ByVal Value As Integer)
            _modifiedByID = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds one currency entry made of an ID, a denomination and an abbreviation.
''' </summary>
Public Class CurrencyTypesInfo
    ''' <summary>
    ''' Three read-write fields feed AbbrevWithDenom, which rebuilds its text on each read. A later
    ''' change to either part shows up at once.
    ''' </summary>
    Private _currencyTypeID As Integer
    Private _denomination As String
    Private _abbreviation As String

    Public Property CurrencyTypeID() As Integer
        Get
            Return _currencyTypeID
        End Get
        Set(ByVal Value As Integer)
            _currencyTypeID = Value
        End Set
    End Property

    Public Property Denomination() As String
        Get
            Return _denomination
        End Get
        Set(ByVal Value As String)
            _denomination = Value
        End Set
    End Property

    ''' <summary>
    ''' Abbreviation is stored without changing case, so "eur" stays "eur" in AbbrevWithDenom.
    ''' </summary>
    Public Property Abbreviation() As String
        Get
            Return _abbreviation
        End Get
        Set(ByVal Value As String)
            _abbreviation = Value
        End Set
    End Property

    ''' <summary>
    ''' Text for a list entry, for example abbreviation "EUR" and denomination "Euro" give "EUR -
    ''' Euro". A part that is Nothing becomes empty, so a missing denomination leaves "EUR - ".
    ''' </summary>
    Public ReadOnly Property AbbrevWithDenom() As String
        Get
            Return _abbreviation & " - " & _denomination
        End Get
    End Property

End Class

''' <summary>
''' Holds the employee's company with its address, all stored as given.
''' </summary>
Public Class CompanyInfo
    ''' <summary>
    ''' Each of the nine fields backs one read-write property. Unlike ClientsInfo, this class
    ''' carries no audit fields.
    ''' </summary>
    Private _companyID As Integer
    Private _companyName As String
    Private _street As String
    Private _unit As String
    Private _city As String
    Private _region As String
    ''' <summary>
    ''' _postalCode is text here too, so a code such as "01234" keeps its leading zero.
    ''' </summary>
    Private _postalCode As String
    Private _country As String
    Private _telephone As String

    ''' <summary>
    ''' CompanyID is a plain number. EmployeeInfo.CompanyID and ProjectInfo.CompanyID hold the same
    ''' kind of value, and no code in these classes compares them.
    ''' </summary>
    Public Property CompanyID() As Integer
        Get
            Return _companyID
        End Get
        Set(ByVal Value As Integer)
            _companyID = Value
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            Return _companyName
        End Get
        Set(ByVal Value As String)
            _companyName = Value
        End Set
    End Property

    Public Property Street() As String
        Get
            Return _street
        End Get
        Set(ByVal Value As String)
            _street = Value
        End Set
    End Property

    Public Property Unit() As String
        Get
            Return _unit
        End Get
        Set(ByVal Value As String)
            _unit = Value
        End Set
    End Property

    Public Property City() As String
        Get
            Return _city
        End Get
        Set(ByVal Value As String)
            _city = Value
        End Set
    End Property

    Public Property Region() As String
        Get
            Return _region
        End Get
        Set(ByVal Value As String)
            _region = Value
        End Set
    End Property

    Public Property PostalCode() As String
        Get
            Return _postalCode
        End Get
        Set(ByVal Value As String)
            _postalCode = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return _country
        End Get
        Set(ByVal Value As String)
            _country = Value
        End Set
    End Property

    Public Property Telephone() As String
        Get
            Return _telephone
        End Get
        Set(ByVal Value As String)
            _telephone = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds one payment method. These are properties, not fields, because the payment combo binds
''' to Name and PaymentMethodID.
''' </summary>
Public Class ExpenseItemPaymentMethodsInfo
    ''' <summary>
    ''' Each of the four fields backs one read-write property, and none of them is checked on set.
    ''' </summary>
    Private _paymentMethodID As Integer
    Private _name As String
    ''' <summary>
    ''' _orderID is only stored. Nothing here sorts by it or requires it to be unique.
    ''' </summary>
    Private _orderID As Integer
    Private _description As String

    Public Property PaymentMethodID() As Integer
        Get
            Return _paymentMethodID
        End Get
        Set(ByVal Value As Integer)
            _paymentMethodID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property OrderID() As Integer
        Get
            Return _orderID
        End Get
        Set(ByVal Value As Integer)
            _orderID = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property
End Class
