''' <summary>
''' Wraps the shared configuration XML. Init must run before any other member, because m_oACConfig
''' stays Nothing until then.
''' </summary>
Friend Class clsACConfig

    Private Const THIS_FILE As String = "clsACConfig"

    ' AcConfig element, attribute, node names.
    Private Const ACCONFIG_ACISERVER As String = "ACIServer"
    Private Const ACCONFIG_CACHE As String = "Cache"
    Private Const ACCONFIG_NUMBER As String = "Number"
    Private Const ACCONFIG_PATH As String = "Path"
    Private Const ACCONFIG_REMOTESITE As String = "RemoteSite"

    Private Const ACCONFIG_BATCHSTORAGEOPTION As String = "BatchStorageOption"
    Private Const ACCONFIG_KFXDB As String = "DorvolinDB"

    Private m_oACConfig As Galtarix.ACConfiguration.ACConfig

    Sub Init(Optional ByVal strACServerPath As String = "", _
             Optional ByVal strACLocalPath As String = "")

        ' Initialize .ACConfig.
        If Len(strACServerPath) = 0 Then
            strACServerPath = Galtarix.RENLETEC.Configuration.AscentInfo.ServerPath()
        End If
        If Len(strACLocalPath) = 0 Then
            strACLocalPath = Galtarix.RENLETEC.Configuration.AscentInfo.LocalPath()
        End If
        m_oACConfig = New Galtarix.ACConfiguration.ACConfig
        m_oACConfig.Initialize(strACServerPath, strACLocalPath)

    End Sub

    Public Function CacheFoldersExist() As Boolean

        Dim oADEACConfig As New Galtarix.RENLETEC.Xml.DataElement
        Dim oADECache As New Galtarix.RENLETEC.Xml.DataElement


        oADEACConfig.SetXmlString(m_oACConfig.Read())

        ' Only the presence of the Cache element is tested. Folders on disk are not checked.
        oADECache = oADEACConfig.FindSingleChildElementByName(ACCONFIG_CACHE)
        If oADECache.IsNull() Then
            CacheFoldersExist = False
        Else
            CacheFoldersExist = True
        End If

    End Function

    ' .ACConfig read/write functions.
    Sub ACConfigAddAttribute(ByVal strElement As String, ByVal strAttributeName As String, ByVal strAttributeValue As String)
        ' Wrapper to replace .ACConfig.write(xml) and .acELEMENT.setProperty(attribute,value).
        ' .acCONFIG can be shared by multiple classes with differing authority, so the
        ' caller may not specify ANY element that is not its own OR possibly corrupt the file.
        ' It is safer to cut out the caller by allowing it to specify only a varying element, attribute and value.

        Dim oADEACConfig, oADEElement As New Galtarix.RENLETEC.Xml.DataElement

        ' The document comes from PreWrite, not Read, and goes back whole through Write. Only the
        ' one named element is changed, and it is created if absent.
        oADEACConfig.SetXmlString(m_oACConfig.PreWrite())

        oADEElement = oADEACConfig.FindSingleChildElementByName(strElement)
        If oADEElement.IsNull() Then
            oADEElement = oADEACConfig.CreateChildElement(strElement)
        End If

        oADEElement.SetStringAttribute(strAttributeName, strAttributeValue)

        m_oACConfig.Write(oADEACConfig.GetXmlString(False))

    End Sub

    Property RemoteSite() As Boolean

        ' Read RemoteSite flag from integrated server element in .ACConfig.
        Get

            Dim oADEACConfig, oADEElement As New Galtarix.RENLETEC.Xml.DataElement

            oADEACConfig.SetXmlString(m_oACConfig.Read())

            oADEElement = oADEACConfig.FindSingleChildElementByName(ACCONFIG_ACISERVER)
            If Not oADEElement.IsNull() Then
                ' A missing attribute defaults to 0, so it reads as False. Any nonzero value
                ' counts as True.
                RemoteSite = (oADEElement.GetLongAttribute(ACCONFIG_REMOTESITE, 0&) <> 0&)
            Else
                RemoteSite = False
            End If

        End Get
        ' Write RemoteSite flag to the integrated server element in .ACConfig.
        Set(ByVal Value As Boolean)

            Dim strRemoteSite As String

            ' Writes "1" or "0", which the getter reads back as nonzero or zero.
            If Value Then
                strRemoteSite = "1"
            Else
                strRemoteSite = "0"
            End If
            ACConfigAddAttribute(ACCONFIG_ACISERVER, ACCONFIG_REMOTESITE, strRemoteSite)

        End Set

    End Property

    Public Function AreBatchesInAccess() As Boolean

        Dim ADEACConfig As New Galtarix.RENLETEC.Xml.DataElement
        Dim ADEACConfigRoot As New Galtarix.RENLETEC.Xml.DataElement
        Dim ADEAccessStorage As New Galtarix.RENLETEC.Xml.DataElement

        Dim strBatchStorageOption As String

        ADEACConfig.SetXmlString(m_oACConfig.Read)

        ADEAccessStorage = ADEACConfig.FindSingleChildElementByName(ACCONFIG_KFXDB)

        ' Missing DorvolinDB or BatchStorageOption falls through to True, so batches are treated as
        ' stored in Access.
        If Not ADEAccessStorage.IsNull Then
            ADEACConfigRoot = ADEAccessStorage.FindSingleChildElementByName(ACCONFIG_BATCHSTORAGEOPTION)
            If Not ADEACConfigRoot.IsNull Then
                strBatchStorageOption = ADEACConfigRoot.ElementText
                ' An option of 0 means Access storage. CShort throws on empty or non-numeric text.
                AreBatchesInAccess = (CShort(strBatchStorageOption) = 0)
                Exit Function
            End If
        End If

        AreBatchesInAccess = True

    End Function

End Class
