-- The remittance database, in SQL that PostgreSQL runs (the SQL Server stand-in hands every
-- statement to PostgreSQL). Loading it starts the sample data afresh.
DROP SCHEMA IF EXISTS dbo CASCADE;
CREATE SCHEMA dbo;

-- Media file formats and their fixed-width fields.
CREATE TABLE dbo.rmtMediaFile (
    rmfNo int PRIMARY KEY,
    rmfName varchar(50) NOT NULL
);
CREATE TABLE dbo.rmtMediaFileDetail (
    rmdNo serial PRIMARY KEY,
    rmfNo int NOT NULL REFERENCES dbo.rmtMediaFile,
    rmdFieldName varchar(50) NOT NULL,  -- a column of dbo.actPayee
    StartPostition int NOT NULL,        -- 1-based
    rmdLength int NOT NULL              -- in bytes
);

-- The payees of a payment batch (aceYear, aceNo).
CREATE TABLE dbo.actPayee (
    aceYear smallint NOT NULL,
    aceNo int NOT NULL,
    apNo int NOT NULL,
    apName varchar(50) NOT NULL,
    bankCode varchar(7) NOT NULL,
    accountNo varchar(16) NOT NULL,
    apAmount int NOT NULL,
    transferFlag char(1) NOT NULL DEFAULT '0',
    transferDate varchar(10),
    PRIMARY KEY (aceYear, aceNo, apNo)
);

CREATE FUNCTION dbo.fn_GetRemitListDT(parAceYear smallint, parAceNo int, parRmfNo int, parLoginUserName varchar, parRemitDate date)
RETURNS TABLE (rmfName varchar, remitDate varchar, loginUserName varchar, apNo int, apName varchar,
               bankCode varchar, accountNo varchar, apAmount int)
LANGUAGE sql AS $$
    SELECT f.rmfName, to_char(parRemitDate, 'YYYY/MM/DD')::varchar, parLoginUserName, p.apNo, p.apName, p.bankCode, p.accountNo, p.apAmount
    FROM dbo.actPayee p LEFT JOIN dbo.rmtMediaFile f ON f.rmfNo = parRmfNo
    WHERE p.aceYear = parAceYear AND p.aceNo = parAceNo
    ORDER BY p.apNo
$$;

-- One bank's format and batch 115/1, so that the pages can be tried.
INSERT INTO dbo.rmtMediaFile VALUES (1, '臺灣銀行');
INSERT INTO dbo.rmtMediaFileDetail (rmfNo, rmdFieldName, StartPostition, rmdLength) VALUES
    (1, 'bankCode', 1, 7), (1, 'accountNo', 8, 14), (1, 'apAmount', 22, 11), (1, 'apName', 33, 20), (1, 'remark', 53, 6);
INSERT INTO dbo.actPayee (aceYear, aceNo, apNo, apName, bankCode, accountNo, apAmount) VALUES
    (115, 1, 1, '王小明', '0040037', '037001234567', 12000),
    (115, 1, 2, '陳美玲', '0040037', '037007654321', 8500),
    (115, 1, 3, '林大同', '7000010', '00012345678901', 300);
