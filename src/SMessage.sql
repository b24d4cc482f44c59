-- SMessage database: the tables and columns that the program uses.
CREATE TABLE D024_Immediate_Communication (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    Sender NVARCHAR(50),
    SenderDate DATETIME,
    Receiver NVARCHAR(50),
    Message NVARCHAR(4000),
    ReadDate DATETIME NULL
);

CREATE TABLE D043_Personnel_Main (
    EL17A0 NVARCHAR(50),
    EL17A2 NVARCHAR(50),
    EL17A8 NVARCHAR(50),
    EL17A13 NVARCHAR(50)
);
