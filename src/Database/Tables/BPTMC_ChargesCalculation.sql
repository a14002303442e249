CREATE TABLE dbo.BPTMC_ChargesCalculation (ChargesType int, Condition varchar(1000), Area varchar(1000), Rate varchar(50),
  DefaultAmt varchar(50), MINimum varchar(1000), MAXimum varchar(1000));
