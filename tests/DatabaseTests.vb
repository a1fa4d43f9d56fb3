Imports Xunit

Public Class DatabaseTests
    Private Shared Function Unique(prefix As String) As String
        ' Each name is the prefix plus the first 8 hex digits of a new GUID. These tests never
        ' delete their rows, so rows left by earlier runs cannot match the new card or item.
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    <Fact>
    Public Sub LoginChecksTheCardPassword()
        Dim card = Unique("店")
        ' The card's columns line up with the expected login answer: braname is the card number
        ' and bramanager the password. photoBe is braname followed by bratip, card & "/北京".
        Sql("MTMzc", "insert into CardInfo (C_ID, braname, bramanager, bratip) values (@p0, @p1, @p2, @p3)", "12", card, "pw1", "/北京")
        Assert.Equal("{""MSG"":""成功"",""error"":""no"",""name"":""" & card & """,""pwd"":""pw1"",""photoBe"":""" & card & "/北京"",""arrMTM"":""未选择""}",
                     Body([Get]("loginMM.ashx?action=get_Login&no=" & card & "&pwd=pw1")))
        ' A wrong password and an unknown card give the same answer. The last login, 测试 with 123,
        ' must succeed even though this test inserts no such card.
        Assert.Equal("{""MSG"":""用户名或密码错误"",""error"":""true""}", Body([Get]("loginMM.ashx?action=get_Login&no=" & card & "&pwd=pw2")))
        Assert.Equal("{""MSG"":""用户名或密码错误"",""error"":""true""}", Body([Get]("loginMM.ashx?action=get_Login&no=nobody&pwd=pw1")))
        Assert.Contains("""MSG"":""成功""", Body([Get]("loginMM.ashx?action=get_Login&no=测试&pwd=123")))
    End Sub

    <Fact>
    Public Sub MeasureTipWritesTheChoices()
        Dim id = NewRecord("170", "65", "男")
        Assert.Equal("cb.done({""statusCode"":200})", Body([Get]("loginMM.ashx?action=measureTip&id=" & id & "&likeCloth=30&likeMTM=修身&likeTIP=备注&luLength=72&luSleeve=60&luTrou=100&luSize=L&lphoneVip=139&Callback=cb.done")))
        ' Each query value lands in a differently named column: luLength→uLength 72,
        ' luSleeve→uSleeve 60, lphoneVip→phoneVip 139, luSize→uSize L, luTrou→uTrou 100,
        ' likeMTM→targetLT 修身, likeCloth→Age 30 and likeTIP→tip 备注.
        Assert.Equal({"72", "60", "139", "L", "100", "修身", "30", "备注"}, Sql("MTMzc", "select uLength, uSleeve, phoneVip, uSize, uTrou, targetLT, Age, tip from BasicsInfo where id = @p0", id))
        ' A Callback that is not a plain name, here alert(1)//, is dropped, and the bare JSON
        ' comes back.
        Assert.Equal("{""statusCode"":200}", Body([Get]("loginMM.ashx?action=measureTip&id=" & id & "&Callback=alert(1)//")))
    End Sub

    <Fact>
    Public Sub GetSizeStockListsSizesAfterNone()
        Dim item = Unique("A")
        Sql("zc_ep", "insert into ItemStock (ItemNo, SizeNo, Number) values (@p0, 'M', '3')", item)
        Sql("zc_ep", "insert into ItemStock (ItemNo, SizeNo, Number) values (@p0, 'L', '0')", item)
        ' 无 comes first, marked active with state 0. Then each size follows in insert order with
        ' its Number as state, the zero-stock L included.
        Assert.Equal("{""statusCode"":200,""list"":[{""val"":""无"",""name"":""a active"",""state"":""0""},{""val"":""M"",""name"":""a"",""state"":""3""},{""val"":""L"",""name"":""a"",""state"":""0""}]}",
                     Body([Get]("photoWeb.ashx?action=getSizeStock&ItemNo=" & item)))
    End Sub

    <Fact>
    Public Sub LinkCardSetsTheUserName()
        Sql("figure", "insert into C_user (username) values ('')")
        ' MAX(id) picks the row just added only while nothing else inserts into C_user between
        ' these two statements.
        Dim id = Sql("figure", "select MAX(id) from C_user")(0).ToString()
        Assert.Equal("{""MSG"":""成功"",""error"":""no""}", Body([Get]("photoWeb.ashx?action=linkCard&userId=" & id & "&loginCard=卡88")))
        Assert.Equal("卡88", Sql("figure", "select username from C_user where id = @p0", id)(0))
    End Sub

    <Fact>
    Public Sub MeasurePhotoListsTheRecordOrNotYet()
        Dim id = NewRecord("170", "65", "男")
        Sql("MTMzc", "update BasicsInfo set mJingN = '胸围,腰围', mJingV = '92,78', tip = '好' where id = @p0", id)
        ' After three header cells (部位, 数值, 放量), each name in mJingN is paired with the value at
        ' the same place in mJingV and a margin of 0. The ids run on from 3 to 8.
        Assert.Equal("{""statusCode"":200,""list"":[{""id"":0,""name"":""部位""},{""id"":1,""name"":""数值""},{""id"":2,""name"":""放量""},{""id"":3,""name"":""胸围""},{""id"":4,""name"":""92""},{""id"":5,""name"":""0""},{""id"":6,""name"":""腰围""},{""id"":7,""name"":""78""},{""id"":8,""name"":""0""}],""tip"":""好""}",
                     Body([Get]("photoWeb.ashx?action=measurePhoto&id=" & id)))
        Dim none = Body([Get]("photoWeb.ashx?action=measurePhoto&id=0"))
        ' For id 0 the expected list ends in 还未量体, and tip is empty.
        Assert.Contains("""name"":""还未量体""}],""tip"":""""", none)
    End Sub

    <Fact>
    Public Sub MeasureAI2ReadsTheDictionaryRow()
        Dim id = NewRecord("181", "77", "男")
        Sql("MTMzc", "insert into BasicDictionary (参考类型, 性别, 身高, 体重, 体型, 胸围, 中腰, 臀围, 肩宽, 袖长, 衣长, 裤长) values ('DATA', '男', @p0, @p1, 'A', 96, 82, 98, 46, 61, 74, 104)", "181", "77")
        Dim answer = Body([Get]("photoWeb.ashx?action=measureAI2&id=" & id))
        ' Figures from the BasicDictionary row come back as JSON numbers (96, 104), while each
        ' margin stays the string "0". The record with height 182 gets 体型超范围 because no row for
        ' 182 is inserted.
        Assert.Contains("{""id"":3,""name"":""胸围""},{""id"":4,""name"":96},{""id"":5,""name"":""0""}", answer)
        Assert.Contains("{""id"":21,""name"":""裤长""},{""id"":22,""name"":104},{""id"":23,""name"":""0""}]", answer)
        Assert.Contains("1.体型超范围", Body([Get]("photoWeb.ashx?action=measureAI2&id=" & NewRecord("182", "77", "男"))))
    End Sub

    <Fact>
    Public Sub MeasureAIReadsTheDataRange()
        Dim id = NewRecord("165", "55", "女")
        Sql("MTMzc", "insert into BasicData (参考类型, 性别, 身高1, 身高2, 体重1, 体重2, 胸围, 腰围, 臀围) values ('DATA', '女', 160, 165, 50, 60, 84, 66, 90)")
        Dim answer = Body([Get]("photoWeb.ashx?action=measureAI&id=" & id))
        Assert.Contains("""name"":""院校国库结合""},{""id"":9,""name"":""胸围""},{""id"":10,""name"":84},{""id"":11,""name"":""0""}", answer)
        Assert.Contains("{""id"":15,""name"":""臀围""},{""id"":16,""name"":90},{""id"":17,""name"":""0""}]", answer)
        ' 160 is outside 身高1 < height, and 60 outside 体重2 > weight; a man has no row.
        For Each other In {NewRecord("160", "55", "女"), NewRecord("165", "60", "女"), NewRecord("165", "55", "男")}
            Assert.Contains("超数据库范围", Body([Get]("photoWeb.ashx?action=measureAI&id=" & other)))
        Next
    End Sub

    <Fact>
    Public Sub ListsShowRecordsWithTheirPhotos()
        Dim name = Unique("李")
        Dim id = NewRecord("175", "70", "男", name)
        ' Both photo names hold a z, as they do when the customer's name does; the front one ends in z.jpg.
        Sql("MTMzc", "insert into ImgInfo (ImgName, ImgUrl, BasicsInfo_ID, infoid) values ('zoe1b.jpg', '', 'c1', @p0)", id)
        Sql("MTMzc", "insert into ImgInfo (ImgName, ImgUrl, BasicsInfo_ID, infoid) values ('zoe1z.jpg', '', 'c1', @p0)", id)
        ' The photo ending in z.jpg becomes src1 and IMG1 even though it was inserted second. Each
        ' URL is the image host with wx_img/ and ImgName appended.
        Assert.Contains("{""id"":" & id & ",""name"":""" & name & """,""time"":"""",""src1"":""https://images.example/wx_img/zoe1z.jpg"",""src2"":""https://images.example/wx_img/zoe1b.jpg""}",
                        Body([Get]("photoWeb.ashx?action=wx_GetList")))
        Assert.Equal("{""MSG"":""0"",""Name"":""姓名:" & name & " 身高:175 体重:70"",""IMG1"":""https://images.example/wx_img/zoe1z.jpg"",""IMG2"":""https://images.example/wx_img/zoe1b.jpg"",""statusCode"":200}",
                     Body([Get]("photoWeb.ashx?action=wx_GetListorder&id=" & id)))
    End Sub

    <Fact>
    Public Sub WebForm1AddsFindsAndUpdatesAFit()
        Dim code = Unique("F")
        Dim fields As New Dictionary(Of String, String) From {{"txtOScode", code}, {"ImgTip", "宽松"}, {"ImgFace", "正面"}, {"ImgSex", "男"}, {"FitAge", "30"}, {"FitState", "1"}, {"FitLine", "直"}, {"Button1", "添加"}}
        Assert.Contains("成功维护图片!", PostBack(fields))
        ' FitAll is never posted and is expected as the number 0, while the posted fields come
        ' back as text.
        Assert.Equal({"宽松", "正面", "男", "30", "1", "直", 0}, Sql("MTMzc", "select ImgTip, ImgFace, ImgSex, FitAge, FitState, FitLine, FitAll from BasicFit where FItImg = @p0", code))
        Dim found = PostBack(New Dictionary(Of String, String) From {{"txtOScode", code}, {"Button3", "查询"}})
        Assert.Contains("查询图片成功!", found)
        Assert.Contains("value=""宽松"" name=""ImgTip""", found)
        Assert.Contains("value=""直"" name=""FitLine""", found)
        fields("ImgTip") = "修身"
        ' Button1 is removed so that the postback carries only Button2, the update button.
        fields.Remove("Button1")
        fields("Button2") = "修改"
        PostBack(fields)
        Assert.Equal("修身", Sql("MTMzc", "select ImgTip from BasicFit where FItImg = @p0", code)(0))
    End Sub
End Class
