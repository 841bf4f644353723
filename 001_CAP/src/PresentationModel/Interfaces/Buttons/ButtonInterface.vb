' Declares the contracts through which a presentation layer hands button definitions and label
' text to point-of-sale screens: keyboard, main screen, hot keys, exceptions, operations, remarks,
' numeric pad and price check. Nearly every member is WriteOnly, so code holding one of these
' interfaces can assign a ButtonFactory or a string but never read it back, and the implementing
' view decides what happens on each set. ITenderButton is the exception, with two read-write
' lists. No call order is fixed by these declarations, and every implementing class must supply
' every member, so adding or renaming one breaks all implementers.
Imports CAP.Model.Domain
Imports CAP.Configuration
Namespace PresentationModel.Interfaces.Buttons
    ''' <summary>
    ''' Unlike the other interfaces in this file, both members have getters, so code holding the
    ''' interface can read back what was assigned or what the implementer built.
    ''' </summary>
    Public Interface ITenderButton

        Property TenderButton As List(Of ButtonFactory)   'add Buttons
        ''' <summary>
        ''' Kept as a list separate from TenderButton; nothing in the declaration ties the two
        ''' lists' lengths or order together, so any pairing by index is up to the callers.
        ''' </summary>
        Property lstTenderType As List(Of TenderType)


    End Interface

    ''' <summary>
    ''' Each key gets its own write-only slot rather than a collection, so the set of keys is fixed
    ''' at compile time: 10 digits, 26 letters and 4 specials as ButtonFactory, plus 10 text-only
    ''' special slots.
    ''' </summary>
    Public Interface IKeyBoardButtons
        'keyboard
        'Numbers
        WriteOnly Property Button0 As ButtonFactory
        WriteOnly Property Button1 As ButtonFactory
        WriteOnly Property Button2 As ButtonFactory
        WriteOnly Property Button3 As ButtonFactory
        WriteOnly Property Button4 As ButtonFactory
        WriteOnly Property Button5 As ButtonFactory
        WriteOnly Property Button6 As ButtonFactory
        WriteOnly Property Button7 As ButtonFactory
        WriteOnly Property Button8 As ButtonFactory
        WriteOnly Property Button9 As ButtonFactory
        'Letters
        WriteOnly Property ButtonA As ButtonFactory
        WriteOnly Property ButtonB As ButtonFactory
        WriteOnly Property ButtonC As ButtonFactory
        WriteOnly Property ButtonD As ButtonFactory
        WriteOnly Property ButtonE As ButtonFactory
        WriteOnly Property ButtonF As ButtonFactory
        WriteOnly Property ButtonG As ButtonFactory
        WriteOnly Property ButtonH As ButtonFactory
        WriteOnly Property ButtonI As ButtonFactory
        WriteOnly Property ButtonJ As ButtonFactory
        WriteOnly Property ButtonK As ButtonFactory
        WriteOnly Property ButtonL As ButtonFactory
        WriteOnly Property ButtonM As ButtonFactory
        WriteOnly Property ButtonN As ButtonFactory
        WriteOnly Property ButtonO As ButtonFactory
        WriteOnly Property ButtonP As ButtonFactory
        WriteOnly Property ButtonQ As ButtonFactory
        WriteOnly Property ButtonR As ButtonFactory
        WriteOnly Property ButtonS As ButtonFactory
        WriteOnly Property ButtonT As ButtonFactory
        WriteOnly Property ButtonU As ButtonFactory
        WriteOnly Property ButtonV As ButtonFactory
        WriteOnly Property ButtonW As ButtonFactory
        WriteOnly Property ButtonX As ButtonFactory
        WriteOnly Property ButtonY As ButtonFactory
        WriteOnly Property ButtonZ As ButtonFactory
        'Specials
        WriteOnly Property ButtonSpace As ButtonFactory
        WriteOnly Property ButtonShift As ButtonFactory
        WriteOnly Property ButtonCaps As ButtonFactory
        WriteOnly Property ButtonBack As ButtonFactory

        ''' <summary>
        ''' These ten slots take a String instead of a ButtonFactory, so only text reaches the
        ''' implementer for them.
        ''' </summary>
        WriteOnly Property ButtonSpecial0 As String
        WriteOnly Property ButtonSpecial1 As String
        WriteOnly Property ButtonSpecial2 As String
        WriteOnly Property ButtonSpecial3 As String
        WriteOnly Property ButtonSpecial4 As String
        WriteOnly Property ButtonSpecial5 As String
        WriteOnly Property ButtonSpecial6 As String
        WriteOnly Property ButtonSpecial7 As String
        WriteOnly Property ButtonSpecial8 As String
        WriteOnly Property ButtonSpecial9 As String


    End Interface

    ''' <summary>
    ''' Covers many screens in one contract, so a view implementing it for one screen still has to
    ''' provide a setter for every member of every other screen.
    ''' </summary>
    Public Interface IButton

        WriteOnly Property Item As ButtonFactory
        WriteOnly Property Qty As ButtonFactory
        WriteOnly Property Names As ButtonFactory

        'main Screen
        WriteOnly Property Min As ButtonFactory

        'left side 
        WriteOnly Property SalesClerk As ButtonFactory
        WriteOnly Property PrinterOnOff As ButtonFactory
        WriteOnly Property PriceCheck As ButtonFactory
        WriteOnly Property Tender As ButtonFactory
        'Right side
        WriteOnly Property HotKeys As ButtonFactory
        WriteOnly Property HotKeysButton As ButtonFactory
        WriteOnly Property OpenDept As ButtonFactory
        WriteOnly Property Exceptions As ButtonFactory

        WriteOnly Property Operations As ButtonFactory
        WriteOnly Property Remarks As ButtonFactory

        'hot Keys screen
        'up Side
        WriteOnly Property CashMain1 As ButtonFactory
        ''' <summary>
        ''' Six fixed slots on the hot-keys screen's upper side; the count is set by the
        ''' declaration, so a seventh needs a new member here and in every implementer.
        ''' </summary>
        WriteOnly Property CashMain2 As ButtonFactory
        WriteOnly Property CashMain3 As ButtonFactory
        WriteOnly Property CashMain4 As ButtonFactory
        WriteOnly Property CashMain5 As ButtonFactory
        WriteOnly Property CashMain6 As ButtonFactory
        'left side
        WriteOnly Property CashChange As ButtonFactory
        'Right Side
        WriteOnly Property QuickButton1 As ButtonFactory
        WriteOnly Property QuickButton2 As ButtonFactory
        WriteOnly Property QuickButton3 As ButtonFactory
        WriteOnly Property QuickButton4 As ButtonFactory
        'Down Side
        WriteOnly Property TenderButton1 As ButtonFactory
        ''' <summary>
        ''' These ten tender slots are individual members, separate from the ITenderButton list; the
        ''' two interfaces share no state through these declarations.
        ''' </summary>
        WriteOnly Property TenderButton2 As ButtonFactory
        WriteOnly Property TenderButton3 As ButtonFactory
        WriteOnly Property TenderButton4 As ButtonFactory
        WriteOnly Property TenderButton5 As ButtonFactory
        WriteOnly Property TenderButton6 As ButtonFactory
        WriteOnly Property TenderButton7 As ButtonFactory
        WriteOnly Property TenderButton8 As ButtonFactory
        WriteOnly Property TenderButton9 As ButtonFactory
        WriteOnly Property TenderButton10 As ButtonFactory

        WriteOnly Property LinkButton1 As ButtonFactory
        WriteOnly Property LinkButton2 As ButtonFactory

        WriteOnly Property SpecialButton1 As ButtonFactory
        WriteOnly Property SpecialButton2 As ButtonFactory
        WriteOnly Property SpecialButton3 As ButtonFactory

        WriteOnly Property HotKeysFirst As ButtonFactory
        WriteOnly Property HotKeysNext As ButtonFactory
        WriteOnly Property HotKeysPrev As ButtonFactory
        WriteOnly Property HotKeysLast As ButtonFactory
        ''' <summary>
        ''' These four are typed HK rather than ButtonFactory; they are named like the
        ''' SpecialButton, LinkButton and QuickButton groups above, but the declaration does not
        ''' link them to those members.
        ''' </summary>
        WriteOnly Property SpecialKeySet As HK
        WriteOnly Property LinkKeySet As HK
        WriteOnly Property QuickKeySet As HK
        WriteOnly Property DefaoultQuickKeySet As HK
        WriteOnly Property HotKeycancel As ButtonFactory
        WriteOnly Property OpenDeptAddToStock As ButtonFactory

        'Exceptions screen
        'Items Button
        WriteOnly Property ExcItemButton01 As ButtonFactory
        WriteOnly Property ExcItemButton02 As ButtonFactory
        WriteOnly Property ExcItemButton03 As ButtonFactory
        WriteOnly Property ExcItemButton04 As ButtonFactory
        WriteOnly Property ExcItemButton05 As ButtonFactory
        WriteOnly Property ExcItemButton06 As ButtonFactory
        WriteOnly Property ExcItemButton07 As ButtonFactory
        WriteOnly Property ExcItemButton08 As ButtonFactory
        WriteOnly Property ExcItemButton09 As ButtonFactory
        WriteOnly Property ExcItemButton10 As ButtonFactory
        WriteOnly Property ExcSaleButton01 As ButtonFactory
        WriteOnly Property ExcSaleButton02 As ButtonFactory
        WriteOnly Property ExcSaleButton03 As ButtonFactory
        WriteOnly Property ExcSaleButton04 As ButtonFactory
        WriteOnly Property ExcSaleButton05 As ButtonFactory
        WriteOnly Property ExcSaleButton06 As ButtonFactory
        WriteOnly Property ExcSaleButton07 As ButtonFactory
        WriteOnly Property ExcSaleButton08 As ButtonFactory
        WriteOnly Property ExcSaleButton09 As ButtonFactory
        WriteOnly Property ExcSaleButton10 As ButtonFactory
        WriteOnly Property ExcOthButton01 As ButtonFactory
        WriteOnly Property ExcOthButton02 As ButtonFactory

        'operation screen
        WriteOnly Property OperationButton01 As ButtonFactory
        WriteOnly Property OperationButton02 As ButtonFactory
        WriteOnly Property OperationButton03 As ButtonFactory
        WriteOnly Property OperationButton04 As ButtonFactory
        WriteOnly Property OperationButton05 As ButtonFactory
        WriteOnly Property OperationButton06 As ButtonFactory
        WriteOnly Property OperationButton07 As ButtonFactory
        WriteOnly Property OperationButton08 As ButtonFactory
        WriteOnly Property OperationButton09 As ButtonFactory
        WriteOnly Property OperationButton10 As ButtonFactory
        WriteOnly Property OperationButton11 As ButtonFactory
        WriteOnly Property OperationButton12 As ButtonFactory
        WriteOnly Property OperationButton13 As ButtonFactory
        WriteOnly Property OperationButton14 As ButtonFactory
        WriteOnly Property OperationButton15 As ButtonFactory
        WriteOnly Property OperationButton16 As ButtonFactory
        WriteOnly Property OperationButton17 As ButtonFactory
        WriteOnly Property OperationButton18 As ButtonFactory

        ''' <summary>
        ''' Numbering resumes here at 21 after OperationButton18, so the group holds 24 numbered
        ''' slots; code that pairs them with a counter has to follow these declared names rather
        ''' than a continuous range.
        ''' </summary>
        WriteOnly Property OperationButton21 As ButtonFactory
        WriteOnly Property OperationButton22 As ButtonFactory
        WriteOnly Property OperationButton23 As ButtonFactory
        WriteOnly Property OperationButton24 As ButtonFactory
        WriteOnly Property OperationButton25 As ButtonFactory
        WriteOnly Property OperationButton26 As ButtonFactory
        WriteOnly Property OperationCancel As ButtonFactory
        'Remarks Screen
        WriteOnly Property RemarksButton1 As ButtonFactory
        ''' <summary>
        ''' Nine numbered remark slots followed by six action slots (accept, cancel, change, help,
        ''' add, hide), each set separately, so the implementer sees no grouping between them.
        ''' </summary>
        WriteOnly Property RemarksButton2 As ButtonFactory
        WriteOnly Property RemarksButton3 As ButtonFactory
        WriteOnly Property RemarksButton4 As ButtonFactory
        WriteOnly Property RemarksButton5 As ButtonFactory
        WriteOnly Property RemarksButton6 As ButtonFactory
        WriteOnly Property RemarksButton7 As ButtonFactory
        WriteOnly Property RemarksButton8 As ButtonFactory
        WriteOnly Property RemarksButton9 As ButtonFactory
        WriteOnly Property RemarksButtonAccept As ButtonFactory
        WriteOnly Property RemarksButtonCancel As ButtonFactory
        WriteOnly Property RemarksButtonChange As ButtonFactory
        WriteOnly Property RemarksButtonHelp As ButtonFactory
        WriteOnly Property RemarksButtonAdd As ButtonFactory
        WriteOnly Property RemarksButtonHide As ButtonFactory

        'LabelItem
        WriteOnly Property labelItem As String
        ''' <summary>
        ''' The label members take plain strings rather than ButtonFactory, so only text crosses
        ''' this interface for item, subtotal, tax and total.
        ''' </summary>
        WriteOnly Property labelSubtotal As String
        WriteOnly Property labelTax As String
        WriteOnly Property labelTotal As String

        'HELP
        WriteOnly Property HelpSite As String

        'Department back handler
        'to add new dept to stock
        WriteOnly Property btnDepartment As ButtonFactory
        'to add new description to stock
        WriteOnly Property btnDescription As ButtonFactory
        'to add new item price to stock
        WriteOnly Property btnItemPrice As ButtonFactory
        'to add new item tax to stock
        WriteOnly Property btnItemTax As ButtonFactory
        'to add new item cost to stock
        WriteOnly Property btnItemCost As ButtonFactory
        'to add new ItemID to stock
        WriteOnly Property btnItemID As ButtonFactory
        'to add new subdescription to stock
        WriteOnly Property btnSubDescrition As ButtonFactory
        'default quickkeys button
        WriteOnly Property btnDefaultQuickKey1 As ButtonFactory
        ''' <summary>
        ''' The default quick-key group has twelve slots, a different count from the four
        ''' QuickButton slots, so the two groups cannot be mapped one-to-one by index.
        ''' </summary>
        WriteOnly Property btnDefaultQuickKey2 As ButtonFactory
        WriteOnly Property btnDefaultQuickKey3 As ButtonFactory
        WriteOnly Property btnDefaultQuickKey4 As ButtonFactory
        WriteOnly Property btnDefaultQuickKey5 As ButtonFactory
        WriteOnly Property btnDefaultQuickKey6 As ButtonFactory
        WriteOnly Property btnDefaultQuickKey7 As ButtonFactory
        WriteOnly Property btnDefaultQuickKey8 As ButtonFactory
        WriteOnly Property btnDefaultQuickKey9 As ButtonFactory
        WriteOnly Property btnDefaultQuickKey10 As ButtonFactory
        WriteOnly Property btnDefaultQuickKey11 As ButtonFactory
        WriteOnly Property btnDefaultQuickKey12 As ButtonFactory

        'Check Amount
        WriteOnly Property btnCheckAmount As ButtonFactory
        ''' <summary>
        ''' Check number and fee are separate slots next to btnCheckAmount; the interface fixes no
        ''' order for assigning them.
        ''' </summary>
        WriteOnly Property btnCheckNumber As ButtonFactory
        WriteOnly Property btnCheckFee As ButtonFactory


    End Interface

    ''' <summary>
    ''' Common dialog actions kept apart from the screen interfaces; a VB class may implement
    ''' several interfaces, so a view can take this one alongside any of the others.
    ''' </summary>
    Public Interface IStandardButton
        WriteOnly Property Accept As ButtonFactory
        WriteOnly Property Cancel As ButtonFactory
        WriteOnly Property Clear As ButtonFactory
        ''' <summary>
        ''' Exit is a reserved VB keyword and could only be used here as a bracketed name, so the
        ''' member is named ExitB.
        ''' </summary>
        WriteOnly Property ExitB As ButtonFactory
    End Interface
    'item,price,qty inside ListView Details
    Public Interface IItemsButtons
        ''' <summary>
        ''' Per the comment above, these serve the ListView details of item, price and qty; only
        ''' setters are declared, so selection or scroll position is not exposed through this
        ''' interface.
        ''' </summary>
        WriteOnly Property Details As ButtonFactory
        WriteOnly Property Up As ButtonFactory
        WriteOnly Property Down As ButtonFactory
    End Interface

    ''' <summary>
    ''' A numeric pad separate from the keyboard digits in IKeyBoardButtons, with its own ten digit
    ''' slots plus decimal and negative; a view implementing both gets two independent sets of digit
    ''' setters.
    ''' </summary>
    Public Interface INumPad
        WriteOnly Property bZero As ButtonFactory
        WriteOnly Property bOne As ButtonFactory
        WriteOnly Property bTwo As ButtonFactory
        WriteOnly Property bThree As ButtonFactory
        WriteOnly Property bFour As ButtonFactory
        WriteOnly Property bFive As ButtonFactory
        WriteOnly Property bSix As ButtonFactory
        WriteOnly Property bSeven As ButtonFactory
        WriteOnly Property bEight As ButtonFactory
        WriteOnly Property bNine As ButtonFactory
        WriteOnly Property bDecimal As ButtonFactory
        WriteOnly Property bNegative As ButtonFactory
    End Interface

    ''' <summary>
    ''' Declares a single setter, Add; any other price-check button would need a new member here and
    ''' in every implementer.
    ''' </summary>
    Public Interface IPriceCheckButtons

        WriteOnly Property Add As ButtonFactory
    End Interface

End Namespace
