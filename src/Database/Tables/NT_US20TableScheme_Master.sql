CREATE TABLE dbo.NT_US20TableScheme_Master (ID int PRIMARY KEY, Description varchar(500), Type varchar(50));
