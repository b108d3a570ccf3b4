-- Tables for cConfig (Location SQLClient or DataBase, Table syscfg) and cLog (target SqlServer,
-- TableName eventlog).
CREATE TABLE syscfg (
    cfg_rid int NOT NULL PRIMARY KEY,
    cfg_section varchar(100) NOT NULL,
    cfg_key varchar(100) NOT NULL,
    cfg_value1 varchar(255) NULL,
    cfg_type int NULL
);

CREATE TABLE eventlog (
    type char(1) NULL,
    [date] datetime NULL,
    source varchar(50) NULL,
    category int NULL,
    event int NULL,
    [user] varchar(128) NULL,
    computer varchar(128) NULL,
    [description] varchar(4000) NULL,
    data varbinary(8000) NULL
);
