-- The reconciled LORRETOR challans under the name the record lookup reads: the rows of ELLANO_RECONCILCHALLAN.
CREATE VIEW dbo.LORRETOR_ReconciliationChallan AS SELECT * FROM dbo.ELLANO_RECONCILCHALLAN;
