Partial Public NotInheritable Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub FetchPageData() Handles CheckButton.Click

        Dim nextStart As Integer
        Dim itemId As String
        Dim pageUrl As String
        Dim searchStart, pos As Integer
        Dim response, listingPage As String
        Dim endPos As Integer
        Dim parts() As String
        Dim linkEnd, formStart As Integer
        Dim linkUrl As String
        Dim formEnd As Integer
        Dim fields() As String
        Dim formText As String
        Dim index As Integer

        ' The first request has no referrer; the page address for the later requests is cut from
        ' its response, and a response without it ends the sub.
        response = AppSettings.Client.SendHttpRequest(ResourceStrings.GetString(1878), ResourceStrings.GetString(1871), Nothing, True, False, -1, 0, "", False, "", False)
        pos = InStr(1, response, ResourceStrings.GetString(5008), CompareMethod.Binary)
        If pos > 0 Then
            pos = InStr(pos, response, ResourceStrings.GetString(5035), CompareMethod.Binary)
            ' The address runs from the second marker up to the next delimiter, and the delimiter
            ' itself is left out.
            If pos > 0 Then endPos = InStr(pos, response, ResourceStrings.GetString(5082), CompareMethod.Binary)
            If endPos > 0 Then
                pageUrl = Mid(response, pos, endPos - pos)
            End If
        End If
        If pageUrl = "" Then
            Exit Sub
        End If

        response = AppSettings.Client.SendHttpRequest(pageUrl, ResourceStrings.GetString(1871), Nothing, True, False, -1, 0, "", False, "", False)
        listingPage = response
        searchStart = 1
        ' Each pass tests one item link in the listing, moving forward through the page until an
        ' item's response has a link containing the wanted marker.
        Do
            ' response is overwritten by each item request, so every pass restores the saved
            ' listing before searching it.
            response = listingPage
            ' nextStart stays 0 when the previous pass found no link, so a pass that finds nothing
            ' ends the whole sub with no token fetched.
            If searchStart = 0 Then
                Exit Sub
            End If
            nextStart = 0
            itemId = ""
            pos = InStr(searchStart, response, ResourceStrings.GetString(5085), CompareMethod.Binary)
            If pos > 0 Then
                pos = InStr(pos, response, ResourceStrings.GetString(5144), CompareMethod.Binary)
                If pos > 0 Then
                    linkEnd = InStr(pos, response, ResourceStrings.GetString(5082), CompareMethod.Binary)
                    ' Only the last segment of the split link text is kept, with its suffix marker
                    ' removed. For example, segments "p", "q", "42" give "42".
                    parts = Split(Mid(response, pos, linkEnd - pos), ResourceStrings.GetString(3339), -1, CompareMethod.Binary)
                    itemId = Replace(parts(UBound(parts)), ResourceStrings.GetString(5183), "", 1, -1, CompareMethod.Binary)
                    nextStart = linkEnd
                End If
            End If
            ' A missing or non-numeric id stops the sub, so a malformed link ends the search and
            ' does not skip ahead.
            If Not IsNumeric(itemId) Then
                Exit Sub
            End If
            ' The timestamp is appended to the item request, which is sent with the listing page
            ' as its referrer.
            response = AppSettings.Client.SendHttpRequest(ResourceStrings.GetString(5194) & itemId & ResourceStrings.GetString(5291) & AppSettings.GetTimeStamp(), ResourceStrings.GetString(1871), Nothing, True, False, -1, 0, pageUrl, False, "", False)
            linkUrl = AppSettings.ExtractTag(response, ResourceStrings.GetString(5348), True)
            If InStr(1, linkUrl, ResourceStrings.GetString(5355), CompareMethod.Binary) <> 0 Then
                Exit Do
            End If
            searchStart = nextStart
        Loop

        ' Once the loop exits through Exit Do, linkUrl is the accepted item's link, and the order
        ' form is read from its response.
        response = AppSettings.Client.SendHttpRequest(linkUrl, ResourceStrings.GetString(1871), Nothing, True, False, -1, 0, pageUrl, False, "", False)
        formStart = InStr(1, response, ResourceStrings.GetString(5384), CompareMethod.Binary)
        If formStart > 0 Then
            formEnd = InStr(formStart, response, ResourceStrings.GetString(5082), CompareMethod.Binary)
            If formEnd > 0 Then
                formText = Mid(response, formStart, formEnd - formStart)
                ' The form text is split into fields, and the first field that contains the token
                ' marker is kept.
                AppSettings.TokenValue = ""
                fields = Split(formText, ResourceStrings.GetString(4819), -1, CompareMethod.Binary)
                For index = 0 To UBound(fields)
                    If InStr(1, fields(index), ResourceStrings.GetString(5453), CompareMethod.Binary) > 0 Then
                        AppSettings.TokenValue = fields(index)
                        Exit For
                    End If
                Next
                ' Stripping the marker leaves only the token value. If no field matched,
                ' TokenValue is left empty.
                AppSettings.TokenValue = Replace(AppSettings.TokenValue, ResourceStrings.GetString(5453), "", 1, -1, CompareMethod.Binary)
            End If
        End If

    End Sub

    Private Sub SubmitOrder() Handles SubmitButton.Click

        Dim pos, payType As Integer
        Dim response As String
        Dim matchPos, numStart, numEnd, itemNumber, listEnd As Integer
        Dim submitUrl As String

        ' Every request here appends AppSettings.UrlSuffix. This first call's response is
        ' discarded.
        AppSettings.Client.SendHttpRequest(ResourceStrings.GetString(5460) & AppSettings.UrlSuffix, ResourceStrings.GetString(1871), Nothing, True, False, -1, 0, "", False, "", False)
        response = AppSettings.Client.SendHttpRequest(ResourceStrings.GetString(5531) & AppSettings.UrlSuffix, ResourceStrings.GetString(1871), Nothing, True, False, -1, 0, "", False, "", False)
        If InStr(1, response, ResourceStrings.GetString(5606), CompareMethod.Binary) > 0 Then
            matchPos = InStr(1, response, ResourceStrings.GetString(5606), CompareMethod.Binary)
            Do
                ' Each match is located by scanning back to the nearest delimiter and forward to
                ' the next one. The text in between must convert with CInt, or an exception is
                ' thrown.
                numStart = InStrRev(response, ResourceStrings.GetString(5082), matchPos, CompareMethod.Binary)
                If numStart > 0 Then
                    numStart = numStart + 1
                    numEnd = InStr(numStart, response, ResourceStrings.GetString(5082), CompareMethod.Binary)
                    itemNumber = CInt(Mid(response, numStart, numEnd - numStart))
                    ' One request is sent per item number found, and each builds two parameters
                    ' from that number.
                    AppSettings.Client.SendHttpRequest(ResourceStrings.GetString(5633) & AppSettings.BuildParam(itemNumber, ResourceStrings.GetString(5718)) & ResourceStrings.GetString(5731) & AppSettings.BuildParam(itemNumber, ResourceStrings.GetString(5742)) & ResourceStrings.GetString(5749) & AppSettings.UrlSuffix, ResourceStrings.GetString(1871), Nothing, True, False, -1, 0, "", False, "", False)
                End If
                ' The next match is searched for after numEnd. A numEnd of 0 ends the loop, which
                ' avoids restarting the search at the beginning.
                If numEnd = 0 Then
                    matchPos = 0
                Else
                    matchPos = InStr(numEnd, response, ResourceStrings.GetString(5606), CompareMethod.Binary)
                End If
            Loop While matchPos <> 0
        End If

        AppSettings.Client.SendHttpRequest(ResourceStrings.GetString(5760) & AppSettings.OrderItemId & ResourceStrings.GetString(5839) & AppSettings.UrlSuffix, ResourceStrings.GetString(1871), Nothing, True, False, -1, 0, "", False, "", False)
        ' A quantity of 1 or less sends no update request, so the server keeps its default
        ' quantity.
        If AppSettings.Quantity > 1 Then
            AppSettings.Client.SendHttpRequest(ResourceStrings.GetString(5930) & AppSettings.UrlSuffix, ResourceStrings.GetString(1443), ResourceStrings.GetString(6009) & AppSettings.OrderItemId & ResourceStrings.GetString(5731) & AppSettings.Quantity, True, False, -1, 0, "", False, "", False)
        End If
        AppSettings.Client.SendHttpRequest(ResourceStrings.GetString(6024) & AppSettings.UrlSuffix, ResourceStrings.GetString(1871), Nothing, True, False, -1, 0, "", False, "", False)

        ' PaymentMode 1 maps to pay type 1, and any other value, including 0, maps to 4.
        If AppSettings.PaymentMode = 1 Then
            payType = 1
        Else
            payType = 4
        End If
        ' OrderData is stored on AppSettings as well as posted here, so the same body stays
        ' available after this sub returns.
        AppSettings.OrderData = ResourceStrings.GetString(6135) & AppSettings.AddressId & ResourceStrings.GetString(6156) & payType & ResourceStrings.GetString(6199)
        response = AppSettings.Client.SendHttpRequest(ResourceStrings.GetString(6475) & AppSettings.UrlSuffix, ResourceStrings.GetString(1443), AppSettings.OrderData, True, False, -1, 0, "", False, "", False)
        pos = InStr(1, response, ResourceStrings.GetString(6552), CompareMethod.Binary)
        If pos > 0 Then
            ' The item is taken from the delimiter before the match up to the next delimiter, and
            ' the +1 skips the opening delimiter.
            pos = InStrRev(response, ResourceStrings.GetString(5082), pos, CompareMethod.Binary) + 1
            listEnd = InStr(pos, response, ResourceStrings.GetString(5082), CompareMethod.Binary)
            ' One substring in the extracted text is replaced before the text is appended to the
            ' submit prefix.
            submitUrl = ResourceStrings.GetString(6563) & Replace(Mid(response, pos, listEnd - pos), ResourceStrings.GetString(6594), ResourceStrings.GetString(4819), 1, -1, CompareMethod.Binary)
            AppSettings.Client.SendHttpRequest(submitUrl, ResourceStrings.GetString(1871), Nothing, True, False, -1, 0, "", False, "", False)
        End If

        ' DateDiff counts whole seconds. For a target 30 s ahead, the result is CurrentTicks +
        ' 30000. CInt throws when the sum goes beyond the Integer range, which a gap of about 24.8
        ' days is enough to cause.
        _startTicks = AppSettings.CurrentTicks() + CInt(DateDiff(DateInterval.Second, Now, AppSettings.StartTime) * 1000)
        _firstText = ResourceStrings.GetString(6605)
        ' Nothing in this code turns either button back on after this point.
        CheckButton.Enabled = False
        SubmitButton.Enabled = False

    End Sub

End Class
