-- 交通費支付資料表 (the stand-in for SQL Server runs this file when its database file is new)
Create Table actPayTrl (
    acmYear smallint Not Null, acmNo smallint, acmNo1 smallint, acmTrlNo int Not Null, acpTrlNo int Not Null,
    acpPayYear smallint, acpPayNo int, acpPayNoPrv int,
    acpTrlEmpCode nvarchar(20), acpTrlEmpName nvarchar(50), acpTrlDepCode nvarchar(20), acpTrlDepName nvarchar(50),
    acpTrlRankCode nvarchar(20), acpTrlRankName nvarchar(50), acpTrlRankLevelCode nvarchar(20), acpTrlRankLevelName nvarchar(50),
    acpTrlDateCount int, acpTrlBillCnt int, acpTrlMoney float, acpTrlMemo nvarchar(200), acpTrlSubMemo nvarchar(200),
    acpDelTime nvarchar(20), acpDelUser nvarchar(50),
    Primary Key (acmYear, acmTrlNo, acpTrlNo));

-- 交通費明細
Create Table actPayDtlTrl (
    acmYear smallint Not Null, acmNo smallint, acmNo1 smallint, acpPayYear smallint, acpPayNoPrv int,
    acpTrlNo int Not Null, acmTrlNo int Not Null, acdNo int Not Null,
    acdDate nvarchar(10), acdDesc nvarchar(100), acdMoney float,
    Primary Key (acmYear, acmTrlNo, acpTrlNo, acdNo));

-- 交通費匯率（美金金額）
Create Table actPayTrlExchangeRate (
    acmYear smallint Not Null, acmTrlNo int Not Null, acpTrlNo int Not Null, aceNo int Not Null,
    aceCurCode nvarchar(10), aceCurName nvarchar(20), aceRate float, aceLocalMoney float, aceMoney float, aceMemo nvarchar(100),
    Primary Key (acmYear, acmTrlNo, acpTrlNo, aceNo));

-- 交通費關聯資料：與支付的連結及請假單號
Create Table relActTrlData (
    acmYear smallint Not Null, acmNo smallint Not Null, acmNo1 smallint Not Null, acpPayYear smallint Not Null, acpPayNoPrv int Not Null,
    relPayNo int, relAbsenceNo nvarchar(20),
    Primary Key (acmYear, acmNo, acmNo1, acpPayYear, acpPayNoPrv));
