CREATE TABLE dbo.Organisation (OrgID serial PRIMARY KEY, OrgNm varchar(500), OrgShortNm varchar(50));
