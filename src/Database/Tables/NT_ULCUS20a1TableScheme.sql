CREATE TABLE dbo.NT_ULCUS20a1TableScheme (ULCUS20a1ID int, ValueID int, NoofTenemets numeric(18,4), NoofTenemetsToSold numeric(18,4));
