Imports System.Windows.Forms
Imports HYSYS
Imports ThPropertyManagerLib

Friend Module COMTh2Hy
    'Code for '2HY' related matters
    'Actually 2CO with variable naming assuming one 'is in a HYSYS environment (easier).

    Dim m_COTHpath As String


    ''' <summary>
    ''' The result is cached in m_COTHpath. The registry is read only while that cache is empty, so
    ''' a failed lookup returns an empty string and is retried on the next call.
    ''' </summary>
    Public Function COTHpath() As String
        'Returns the path to COMThermo model files
        Dim CO_MODELpath As Object 'handles space in path (e.g. "C:\Program Files...")

        If Len(m_COTHpath) = 0 Then
            CO_MODELpath = regKeyGetString("SOFTWARE\Microsoft\Windows\CurrentVersion", "CommonFilesDir", Microsoft.Win32.RegistryHive.LocalMachine)
            If IsNothing(CO_MODELpath) = False Then
                m_COTHpath = CO_MODELpath & "\hyprotech\comthermo\"
            End If
        End If
        COTHpath = m_COTHpath

    End Function

    ''' <summary>
    ''' A missing attribute comes back as null. It is mapped to an empty string so callers can
    ''' always compare strings.
    ''' </summary>
    Public Function getAttribute(ByRef Item As MSXML2.IXMLDOMElement, ByRef attribName As String) As String
        Dim myval As Object
        'Returns the value of an xml node's attribute but checks for 'null' value...
        myval = Item.getAttribute(attribName)
        If VarType(myval) = vbNull Then
            getAttribute = ""
        Else
            getAttribute = CStr(myval)
        End If
    End Function

    Public Const g_COTHnoneModel As String = "None" ' in COMThermo W-R there's no dampening, just switch to the Null model
    Public Const MIN_FUG As Short = -70
    Public Const MAX_FUG As Short = 70

    Private XMLMatrix(,) As String
    Private XMLFlaVector() As String
    Private XMLLiqModelVector() As String
    Private XMLVapModelVector() As String
    Private XMLLiqFileVector() As String
    Private XMLVapFileVector() As String
    Public LiqPP As String
    Public VapPP As String
    Public FlaPP As String

    Public Sub LoadXML()
        Const Path As String = "Models" 'Does not seem like we can have more than one path at a time
        Dim xmldom As MSXML2.DOMDocument60
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim CO_MODELpath As String 'handles space in path (e.g. "C:\Program Files...")

        On Error GoTo LError
        xmldom = New MSXML2.DOMDocument60
        Dim FileCount As Integer = 0
        CO_MODELpath = COTHpath() + Path

        Dim proceed As Boolean = True

        Dim files() As IO.FileInfo = Nothing
        ' The first pass tries the default folder without a message. After that, each chosen
        ' folder with no xml files shows a message and prompts again. A folder that does not exist
        ' keeps FileCount at 0 and also prompts again. Cancelling exits with nothing loaded.
        Do
            Dim xmlFolder As New IO.DirectoryInfo(CO_MODELpath)
            If xmlFolder.Exists Then
                files = xmlFolder.GetFiles("*.xml", IO.SearchOption.TopDirectoryOnly)
                FileCount = files.Length()
                If FileCount = 0 AndAlso Not proceed Then
                    MsgBox("Sorry, the selected path does not contain any COMThermo model files")
                End If
            End If
            proceed = False
            If FileCount = 0 Then
                'Get the correct path to the models
                Dim fBrowser As New FolderBrowserDialog
                fBrowser.Description = "Please locate folder with COMThermo model files (such as pr_vapor.xml)"
                fBrowser.ShowNewFolderButton = False
                If (fBrowser.ShowDialog() <> DialogResult.OK) Then
                    Exit Sub
                End If
                CO_MODELpath = fBrowser.SelectedPath
            End If
        Loop While FileCount = 0
        ' Row 0 holds the file path, row 1 the phase name and row 2 the model or flash family
        ' name. There is one column per file.
        ReDim XMLMatrix(2, files.Length - 1)

        If Not (checkXMLversion()) Then
            Exit Sub
        End If

        ' j, k and l are passed ByRef and shared across all files, so each file appends at the
        ' next free slot of the liquid, vapour and flash vectors.
        For i = 0 To files.Length - 1
            readXMLfile(xmldom, files(i).FullName, i, j, k, l)
        Next

        Exit Sub
LError:
        popUpError(100, "while loading COMThermo XML models")

    End Sub

    Public Function checkXMLversion() As Boolean
        'uses the new DOM xml to check that MSXML6 is available (should be if HYSYS v9+ is available)
        Dim xmldom As MSXML2.DOMDocument60
        On Error GoTo LError
        xmldom = New MSXML2.DOMDocument60
        Dim myUrl = xmldom.url
        checkXMLversion = True
        Exit Function

LError:
        popUpError(100, "MSXML6 not present on the machine. It should be installed by HYSYS v9 or later")
    End Function

    ''' <summary>
    ''' Fills column i of XMLMatrix and may append to one vector. Any error stops reading this file
    ''' without a message.
    ''' </summary>
    Public Function readXMLfile(ByRef xmldom As MSXML2.DOMDocument60, ByRef filepath As String, ByRef i As Integer, ByRef j As Integer, ByRef k As Integer, ByRef l As Integer) As Boolean
        Dim childDom As MSXML2.IXMLDOMElement
        Dim m As MSXML2.IXMLDOMElement
        Dim n As Short
        'Read the Vapor XML and buils a vector with these properties
        'Surely there must be a better way to obtain the NAME attribute than this do loop...
        On Error GoTo LError
        XMLMatrix(0, i) = filepath
        xmldom.load(XMLMatrix(0, i))
        logVar("LoadXML5" & XMLMatrix(0, i))
        If xmldom.childNodes.length Then
            For Each childDom In xmldom.documentElement.childNodes
                If childDom.nodeName = "Phase" Then
                    XMLMatrix(1, i) = getAttribute(childDom, "NAME")
                ElseIf childDom.nodeName = "PropertyModel" Then
                    'No need to look at the encapsulated packages such as PcSaft, PrSulfur ... 
                    If sameId(getAttribute(childDom, "TYPE"), "ExtendedPkg") Then
                        ' Extended packages leave the model row empty and are never added to the
                        ' liquid or vapour vectors.
                        Exit Function
                    End If
                    XMLMatrix(2, i) = getAttribute(childDom, "NAME")
                    ' Siblings after PropertyModel are not read, so a Phase element placed after
                    ' it would be missed.
                    Exit For
                ElseIf childDom.nodeName = "FlashSettings" Then
                    For n = 0 To childDom.childNodes.length - 1
                        m = childDom.childNodes.item(n)
                        If m.nodeName = "FlashFamily" Then
                            XMLMatrix(2, i) = m.getAttribute("NAME")
                            ' Tagging the column as "Flash" keeps flash files out of the liquid
                            ' and vapour vectors below.
                            XMLMatrix(1, i) = "Flash"
                            'Redim is to be avoided but we don't know how many flash types we'll have
                            ReDim Preserve XMLFlaVector(l)
                            XMLFlaVector(l) = XMLMatrix(2, i)
                            l = l + 1
                            Exit For
                        End If
                    Next
                End If
            Next
            'And now the properties
            If XMLMatrix(1, i) = "Liquid" Then
                ReDim Preserve XMLLiqModelVector(j)
                ReDim Preserve XMLLiqFileVector(j)
                XMLLiqModelVector(j) = XMLMatrix(2, i)
                XMLLiqFileVector(j) = XMLMatrix(0, i)
                j = j + 1
            ElseIf XMLMatrix(1, i) = "Vapor" Or XMLMatrix(1, i) = "Vapour" Then
                ReDim Preserve XMLVapModelVector(k)
                ReDim Preserve XMLVapFileVector(k)
                XMLVapModelVector(k) = XMLMatrix(2, i)
                XMLVapFileVector(k) = XMLMatrix(0, i)
                k = k + 1
            End If
        End If
        Exit Function

LError:
        Exit Function

    End Function

    ''' <summary>
    ''' Returns False only when all three vectors are empty. Each vector that was never filled comes
    ''' back as a single empty slot.
    ''' </summary>
    Public Function GetVectors(ByRef vapor() As String, ByRef liquid() As String, ByRef flash() As String) As Boolean
        On Error GoTo LError

        Dim result(2) As Boolean
        result(0) = GetVector(XMLVapModelVector, vapor)
        result(1) = GetVector(XMLLiqModelVector, liquid)
        result(2) = GetVector(XMLFlaVector, flash)


        If (Not (result(0))) And (Not (result(1))) And (Not (result(2))) Then
            GetVectors = False
            Exit Function
        End If

        GetVectors = True
        Exit Function

LError:
        popUpError(100, "GetVectors")

    End Function

    Public Sub FromVec2List(ByRef vector() As String, ByRef list As ListBox)
        list.Items.Clear()
        ' Empty slots are skipped, so the one-slot placeholder from GetVector gives an empty list.
        For i = LBound(vector, 1) To UBound(vector, 1)
            If Not String.IsNullOrEmpty(vector(i)) Then
                list.Items.Add(vector(i))
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Returns False and a one-slot array when vectorIn was never allocated.
    ''' </summary>
    Public Function GetVector(ByRef vectorIn() As String, ByRef vectorOut() As String) As Boolean
        'Check if a vector is allocated to prevent an error at runtime.
        GetVector = False
        On Error GoTo LError
        If vectorIn Is Nothing Then
            ReDim vectorOut(0)
            Exit Function
        Else
            'Check if allocated 
            LBound(vectorIn, 1)
        End If
        ' Arrays are reference types, so the caller gets the module's own array rather than a
        ' copy.
        vectorOut = vectorIn
        GetVector = True
        Exit Function
LError:
        ReDim vectorOut(0)
        Exit Function
    End Function

    ''' <summary>
    ''' Any phase that does not match "Vapor" gets the liquid file list.
    ''' </summary>
    Public Function COTHmodelFilenames(ByRef COphase As String)
        'Returns the set (vector) of liquid or vapor file names
        COTHmodelFilenames = IIf(sameId(COphase, "Vapor"), XMLVapFileVector, XMLLiqFileVector)
    End Function

    Public Function COTHmodel2filename(ByRef model As String, ByRef COphase As String) As String
        'Returns the model file between curly brackets from a COMThermo model name and phase.
        COTHmodel2filename = ""
        'COphase can be "Vapor or Liquid" (HYPropPkg) or "Vapor/Vapour or Liquid" (HYthermo).
        If sameId(COphase, "Vapor") Then
            ' COphase is ByRef, so the caller's variable is also changed to "Vapour".
            COphase = "Vapour"   'the usual XML entry is with the ''u'; readXMLfile also takes "Vapor"
        End If
        ' LoadXML must have run first. When no column matches, the result is an empty string.
        For i = 0 To UBound(XMLMatrix, 2)
            If sameId(COphase, XMLMatrix(1, i)) Or sameId(COphase, "Vapour") And sameId(XMLMatrix(1, i), "Vapor") Then
                If sameId(model, XMLMatrix(2, i)) Then
                    COTHmodel2filename = XMLMatrix(0, i)
                    Exit For
                End If
            End If
        Next i
    End Function

    Public Function HY2COTHphase(ByRef ptm As PhaseTypeModel_enum) As tagPhaseTypeEnum
        HY2COTHphase = IIf(ptm = PhaseTypeModel_enum.ptmVapour, tagPhaseTypeEnum.xptVapour, tagPhaseTypeEnum.xptLiquid)
    End Function

    Public Function COTH2HYphase(ByRef COTHphaseName As tagPhaseTypeEnum) As PhaseTypeModel_enum
        COTH2HYphase = IIf(COTHphaseName = tagPhaseTypeEnum.xptVapour, PhaseTypeModel_enum.ptmVapour, PhaseTypeModel_enum.ptmLiquid)
    End Function

    ''' <summary>
    ''' Only the exact string "Vapor" maps to vapour, so "Vapour" maps to liquid.
    ''' </summary>
    Public Function CO2COTHphase(ByRef COphaseName As String) As tagPhaseTypeEnum
        'Converts a COMThermo phase name (String) into enumerated integer.
        CO2COTHphase = IIf(COphaseName = "Vapor", tagPhaseTypeEnum.xptVapour, tagPhaseTypeEnum.xptLiquid)
    End Function

    Public Function COTH2COphase(ByRef COTHphaseName As tagPhaseTypeEnum) As String
        'Converts a COMThermo phase name (integer) into a String
        COTH2COphase = IIf(COTHphaseName = tagPhaseTypeEnum.xptVapour, "Vapor", "Liquid")
    End Function

    ''' <summary>
    ''' Only the exact string "Vapor" maps to vapour, so "Vapour" maps to liquid.
    ''' </summary>
    Public Function CO2HYphase(ByRef COphaseName As String) As PhaseTypeModel_enum
        'Converts an activeXtender phase (String) into enumerated integer.
        CO2HYphase = IIf(COphaseName = "Vapor", PhaseTypeModel_enum.ptmVapour, PhaseTypeModel_enum.ptmLiquid)
    End Function

    Public Function HY2COphase(ByRef ptm As PhaseTypeModel_enum) As String
        'Converts an activeXtender phase (integer) into a String
        HY2COphase = IIf(ptm = PhaseTypeModel_enum.ptmVapour, "Vapor", "Liquid")
    End Function

End Module
