-- Database MTMzc: the tables and columns that the site reads and writes.
CREATE TABLE CardInfo (
    C_ID int NOT NULL,
    braname nvarchar(50) NOT NULL,
    bramanager nvarchar(50),
    bratip nvarchar(200)
);

CREATE TABLE BasicsInfo (
    id int IDENTITY(1,1) PRIMARY KEY,
    Height nvarchar(20),
    Weight nvarchar(20),
    Sex nvarchar(10),
    Name nvarchar(50),
    State int,
    CreateTime nvarchar(50),
    phonenum nvarchar(50),
    uLength nvarchar(50),
    uSleeve nvarchar(50),
    phoneVip nvarchar(50),
    uSize nvarchar(50),
    uTrou nvarchar(50),
    targetLT nvarchar(50),
    Age nvarchar(50),
    tip nvarchar(500),
    mJingN nvarchar(1000),
    mJingV nvarchar(1000)
);

CREATE TABLE ImgInfo (
    ImgName nvarchar(200),
    ImgUrl nvarchar(500),
    BasicsInfo_ID nvarchar(50),
    infoid int
);

CREATE TABLE BasicFit (
    FItImg nvarchar(100) NOT NULL,
    ImgTip nvarchar(500),
    ImgFace nvarchar(100),
    ImgTime nvarchar(50),
    FitAll int,
    ImgSex nvarchar(10),
    FitAge nvarchar(50),
    FitState nvarchar(50),
    FitLine nvarchar(100)
);

-- measureAI2 answers columns 6 to 12 of the row for a height and weight.
CREATE TABLE BasicDictionary (
    DDID int IDENTITY(1,1) PRIMARY KEY,
    参考类型 nvarchar(20),
    性别 nvarchar(10),
    身高 int,
    体重 int,
    体型 nvarchar(20),
    胸围 float,
    中腰 float,
    臀围 float,
    肩宽 float,
    袖长 float,
    衣长 float,
    裤长 float
);

-- measureAI answers columns 12 to 14 of the row whose ranges hold a height and weight.
CREATE TABLE BasicData (
    ID int IDENTITY(1,1) PRIMARY KEY,
    参考类型 nvarchar(20),
    性别 nvarchar(10),
    身高1 int,
    身高2 int,
    体重1 int,
    体重2 int,
    年龄1 int,
    年龄2 int,
    体型 nvarchar(20),
    肩型 nvarchar(20),
    备注 nvarchar(200),
    胸围 float,
    腰围 float,
    臀围 float
);
