CREATE TABLE dbo.Organisation (OrgID serial PRIMARY KEY, OrgNm varchar(500));
