-- The jobs' tables and functions on PostgreSQL, which stands in for the system's SQL Server.
-- Loaded by start.sh at every start; each statement leaves what is already there.
CREATE SCHEMA IF NOT EXISTS dbo;

-- SQL Server's two-value IsNull.
CREATE OR REPLACE FUNCTION isnull(anyelement, anyelement) RETURNS anyelement
    LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';

-- Payee rows of the payment batches (批號).
CREATE TABLE IF NOT EXISTS dbo.ActPayeeData (
    "年度" smallint NOT NULL, "批號" varchar(20) NOT NULL,
    "部門代碼" varchar(10), "部門名稱" varchar(50), "科目年度別" integer,
    "計畫代碼" varchar(20), "計畫名稱" varchar(100), "用途別代碼" varchar(20), "用途別名稱" varchar(100),
    "應付金額" numeric(14, 2), "費用種類代碼" varchar(2), "退件旗標" varchar(1), "是否審核" varchar(1)
);

CREATE OR REPLACE FUNCTION dbo.fn_GetActPayeeDataDT(integer) RETURNS SETOF dbo.ActPayeeData
    LANGUAGE sql STABLE AS 'SELECT * FROM dbo.ActPayeeData WHERE "年度" = $1';

-- Pay-visa rows: what a payment of a batch pays, row by row.
CREATE TABLE IF NOT EXISTS dbo.ActPayVisa (
    "acmYear" integer, "acmNo" integer, "acvNo" integer, "acmNo1" integer, "acvNo1" integer,
    "acpPayYear" integer, "acpPayNo" integer, "acmNo2" integer, "acvNo2" integer, "acvSubNo" integer,
    "acvOutlayYear" integer, "acpItemNo" integer, "acpCheckNo" integer, "acvPlanCode" varchar(20),
    "acpPayKind" integer, "acvOutlayCode" varchar(20), "acpPayeeNo" integer, "acvBgtDepCode" varchar(10),
    "acpGroupNo" varchar(20), "acpPayeeName" varchar(100), "acpBankCode" varchar(10), "acpAccount" varchar(30),
    "acpPayDate" varchar(10), "acvMemo" varchar(200), "acpKind" varchar(1), "acvMoney" numeric(14, 2)
);

-- Visa rows with the money each has left.
CREATE TABLE IF NOT EXISTS dbo.ActVisa (
    "acmYear" integer, "acmNo" integer, "acvNo" integer, "acmNo1" integer, "acvNo1" integer,
    "acmNo2" integer, "acvNo2" integer, "acvSubNo" integer, "acvOutlayYear" integer, "acvItemNo" integer,
    "acvCheckNo" integer, "acvPayeeNo" integer, "acvPlanCode" varchar(20), "acvPayKind" integer,
    "acvBgtYear" integer, "acvMonth" integer, "acvOutlayCode" varchar(20), "acvBgtDepCode" varchar(10),
    "acvDate" varchar(10), "acvMemo" varchar(200), "acvPayeeName" varchar(100), "acvBankCode" varchar(10),
    "acvAccount" varchar(30), "acvKind" varchar(1), "acvUserID" varchar(20), "acvNote" varchar(200),
    "acvMoney" numeric(14, 2), "VisaMoneyLeft" numeric(14, 2)
);
