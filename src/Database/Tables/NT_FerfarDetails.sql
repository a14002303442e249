CREATE TABLE dbo.NT_FerfarDetails (FerfarDetailID serial PRIMARY KEY, FerfarID int, FerfarDetails varchar(4000));
