-- The holidays that dbo.getHoliday counts (the code reads them only through that function).
CREATE TABLE dbo.Mst_Holiday (ID serial PRIMARY KEY, HolidayDate date, HolidayName varchar(200));
