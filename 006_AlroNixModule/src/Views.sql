-- The database views the read-only classes of this module map onto (MariaDB). Run by Updater after
-- every schema update: the schema update makes an empty table of each view's name, which is dropped
-- first (DROP TABLE leaves an existing view alone). Every view has a column for each member of its class.

-- GLAccountRowsforBookEntry: the not yet booked rows of registry entries (VAT rows and controlling rows)
-- and of invoices (rows and VAT rows), each under its own Oid, not yet ticked ready for book entry.
DROP TABLE IF EXISTS `vv_GLAccountRowsforBookEntry`;
CREATE OR REPLACE VIEW `vv_GLAccountRowsforBookEntry` AS
SELECT r.`Oid`, COALESCE(w.`PartnerType`, -1) AS `PartnerType`, 1 AS `GLRowsTypeVAT`, h.`CustomersFrom`, h.`Customers`,
  h.`F_DateExecution` AS `DateExecution`, h.`DocumentNumber`, h.`RegistryNumber`, NULL AS `DebitChartOfAccounts`,
  NULL AS `CreditChartOfAccounts`, NULL AS `Controlling`, NULL AS `JobNumberObjects`, NULL AS `UniqueObjects`, NULL AS `CostPlace`,
  NULL AS `CostHolder`, h.`F_CurrencyRate` AS `CurrencyRate`, r.`BruttoAmount` AS `AmountHUF`,
  COALESCE(r.`BruttoAmount` / NULLIF(h.`F_CurrencyRate`, 0), 0) AS `AmountDEV`, r.`Note` AS `Note1`, h.`ShortName` AS `Note2`,
  r.`VAT`, NULL AS `ChartOfAccounts2`, '' AS `IsReinvoice`, NULL AS `ContractRows`, h.`Oid` AS `RegistryHeader`,
  NULL AS `InvoiceHeader`, h.`CurrentWorkflowSystemSteps` AS `WorkflowSystemSteps`, NULL AS `WorkflowMessage`
FROM `RegistryRowsFinancial` r JOIN `RegistryHeader` h ON h.`Oid` = r.`RegistryHeader`
  LEFT JOIN `RegistryType` t ON t.`Oid` = h.`RegistryType` LEFT JOIN `WorkflowSystem` w ON w.`Oid` = t.`WorkflowSystem`
WHERE r.`GCRecord` IS NULL AND h.`GCRecord` IS NULL AND h.`F_GLAccounts` IS NULL AND NOT r.`F_ReadyforBookEntryRows`
UNION ALL
SELECT c.`Oid`, COALESCE(w.`PartnerType`, -1), 0, h.`CustomersFrom`, h.`Customers`, COALESCE(c.`DateExecution`, h.`F_DateExecution`),
  h.`DocumentNumber`, h.`RegistryNumber`, c.`ChartOfAccounts`, NULL, c.`Controlling`, c.`JobNumberObjects`, c.`UniqueObjects`,
  c.`CostPlace`, c.`CostHolder`, h.`F_CurrencyRate`, c.`Amount`, COALESCE(c.`Amount` / NULLIF(h.`F_CurrencyRate`, 0), 0),
  c.`Note`, h.`ShortName`, NULL, NULL, IF(c.`IsReInvoice`, 'X', ''), c.`ContractRows`, h.`Oid`, NULL,
  h.`CurrentWorkflowSystemSteps`, c.`WorkflowMessage`
FROM `RegistryRowsFinancialControlling` c JOIN `RegistryHeader` h ON h.`Oid` = c.`RegistryHeader`
  LEFT JOIN `RegistryType` t ON t.`Oid` = h.`RegistryType` LEFT JOIN `WorkflowSystem` w ON w.`Oid` = t.`WorkflowSystem`
WHERE c.`GCRecord` IS NULL AND h.`GCRecord` IS NULL AND h.`F_GLAccounts` IS NULL AND NOT c.`F_ReadyforBookEntryRows`
UNION ALL
SELECT i.`Oid`, COALESCE(w.`PartnerType`, -1), 0, h.`CustomersFrom`, h.`Customers`, COALESCE(i.`DateExecution`, h.`DateExecution`),
  h.`DocumentNumber`, NULL, i.`ChartOfAccounts`, NULL, i.`Controlling`, i.`JobNumberObjects`, i.`UniqueObjects`, i.`CostPlace`,
  i.`CostHolder`, h.`CurrencyRate`, i.`SumPriceHUF`, i.`SumPriceDEV`, i.`ShortName`, h.`Description`, i.`VAT`, NULL, '',
  i.`ContractRows`, NULL, h.`Oid`, i.`WorkflowSystemSteps`, NULL
FROM `InvoiceRows` i JOIN `InvoiceHeader` h ON h.`Oid` = i.`InvoiceHeader`
  LEFT JOIN `InvoiceType` t ON t.`Oid` = h.`InvoiceType` LEFT JOIN `WorkflowSystem` w ON w.`Oid` = t.`WorkflowSystem`
WHERE i.`GCRecord` IS NULL AND h.`GCRecord` IS NULL AND h.`GLAccounts` IS NULL AND NOT i.`ReadyforBookEntryRows`
UNION ALL
SELECT v.`Oid`, COALESCE(w.`PartnerType`, -1), 1, h.`CustomersFrom`, h.`Customers`, COALESCE(v.`DateVAT`, h.`DateExecution`),
  h.`DocumentNumber`, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, h.`CurrencyRate`, v.`AmountVATHUF`, v.`AmountVATDEV`, NULL,
  h.`Description`, v.`VAT`, NULL, '', NULL, NULL, h.`Oid`,
  (SELECT MIN(x.`WorkflowSystemSteps`) FROM `InvoiceRows` x WHERE x.`InvoiceHeader` = h.`Oid` AND x.`GCRecord` IS NULL), NULL
FROM `InvoiceVATRows` v JOIN `InvoiceHeader` h ON h.`Oid` = v.`InvoiceHeader`
  LEFT JOIN `InvoiceType` t ON t.`Oid` = h.`InvoiceType` LEFT JOIN `WorkflowSystem` w ON w.`Oid` = t.`WorkflowSystem`
WHERE v.`GCRecord` IS NULL AND h.`GCRecord` IS NULL AND h.`GLAccounts` IS NULL AND NOT v.`ReadyforBookEntryRows`;

-- RegistryBankTransferView: every bank transfer with its entry's gross amount (offered), what the
-- entry's transfers leave of it (difference) and what the bank documents have not yet paid (balance).
DROP TABLE IF EXISTS `vv_RegistryBankTransfer`;
CREATE OR REPLACE VIEW `vv_RegistryBankTransfer` AS
SELECT b.`Oid`, b.`RegistryHeader`, b.`AmountHUF`, b.`AmountDEV`, b.`DatePayment`, b.`IsBlocked`, b.`Note`, b.`BankSavedFileName`,
  b.`BankPrepareName`, h.`F_AmountBruttoHUF` - COALESCE(p.`PaidHUF`, 0) AS `BallanceHUF`,
  h.`F_AmountBruttoDEV` - COALESCE(p.`PaidDEV`, 0) AS `BallanceDEV`,
  h.`F_AmountBruttoHUF` - s.`SumHUF` AS `DifferenceHUF`, h.`F_AmountBruttoDEV` - s.`SumDEV` AS `DifferenceDEV`,
  h.`F_AmountBruttoHUF` AS `OfferedHUF`, h.`F_AmountBruttoDEV` AS `OfferedDEV`
FROM `RegistryBankTransfer` b JOIN `RegistryHeader` h ON h.`Oid` = b.`RegistryHeader`
  JOIN (SELECT `RegistryHeader`, SUM(`AmountHUF`) AS `SumHUF`, SUM(`AmountDEV`) AS `SumDEV` FROM `RegistryBankTransfer`
        WHERE `GCRecord` IS NULL GROUP BY `RegistryHeader`) s ON s.`RegistryHeader` = b.`RegistryHeader`
  LEFT JOIN (SELECT r.`Customer`, r.`ConnectInfo`, SUM(r.`OutAmountHUF`) AS `PaidHUF`, SUM(r.`OutAmountDEV`) AS `PaidDEV`
        FROM `GLRows` r JOIN `GLHeader` g ON g.`Oid` = r.`GLHeader`
        WHERE g.`GLDocumentType` = 2 AND r.`PartnerType` = 1 AND r.`GCRecord` IS NULL AND g.`GCRecord` IS NULL
        GROUP BY r.`Customer`, r.`ConnectInfo`) p ON p.`Customer` = h.`Customers` AND p.`ConnectInfo` = h.`DocumentNumber`
WHERE b.`GCRecord` IS NULL AND h.`GCRecord` IS NULL;

-- GLBankPrepareNameGroup: each bank transfer batch name once.
DROP TABLE IF EXISTS `vv_RegistryBankTransferPrepareName`;
CREATE OR REPLACE VIEW `vv_RegistryBankTransferPrepareName` AS
SELECT `BankPrepareName` AS `Oid`, `BankPrepareName` FROM `RegistryBankTransfer`
WHERE `GCRecord` IS NULL AND `BankPrepareName` <> '' GROUP BY `BankPrepareName`;

-- ProductSelect: every product once (under its own Oid) with its stock row of the most free quantity.
DROP TABLE IF EXISTS `vv_ProductSelect`;
CREATE OR REPLACE VIEW `vv_ProductSelect` AS
SELECT p.`Oid`, p.`Oid` AS `Products`,
  (SELECT c.`Oid` FROM `StorageComputed` c WHERE c.`Products` = p.`Oid` AND c.`GCRecord` IS NULL ORDER BY c.`QTTFree` DESC LIMIT 1) AS `StorageComputed`
FROM `Products` p WHERE p.`GCRecord` IS NULL;

-- RateDiffView: partner rows of bank and cash documents in a foreign currency (under the row's Oid) not yet
-- settled by a rate difference (the row's own, or its bank, cash or compensation document's), paid at another rate than their item was booked at on its GL account
-- document (a GLAccounts header); the difference in HUF is the paid amount at the booked rate against the paid amount in HUF.
DROP TABLE IF EXISTS `vv_WaitforRateDiff`;
CREATE OR REPLACE VIEW `vv_WaitforRateDiff` AS
SELECT x.*, ROUND(x.`InAmountHUF` - x.`InAmountHUF_Account`, 2) AS `InAmountHUF_Diff`,
  ROUND(x.`OutAmountHUF_Account` - x.`OutAmountHUF`, 2) AS `OutAmountHUF_Diff`, 0 AS `GLRowsRatediff`,
  SIGN(IF(x.`PartnerType` = 0, x.`InAmountHUF` - x.`InAmountHUF_Account`, x.`OutAmountHUF_Account` - x.`OutAmountHUF`)) AS `RateDiffState`
FROM (SELECT r.`Oid`, g.`CustomersFrom`, r.`PartnerType`, r.`Customer` AS `Customers`, r.`ConnectInfo`,
    a.`DateExecution` AS `DateExecution_Account`, a.`CurrencyName` AS `CurrencyName_Account`, a.`AmountDEV` AS `AmountDEV_Account`,
    a.`AmountDEV` - COALESCE(q.`PaidDEV`, 0) AS `BallanceDEV_Account`, a.`CurrencyRate` AS `CurrencyRate_Account`, r.`LiquidAssets`,
    r.`DateExecution`, r.`InAmountDEV`, r.`OutAmountDEV`, r.`InAmountDEV2`, r.`OutAmountDEV2`, g.`CurrencyRate`,
    r.`InAmountHUF`, r.`OutAmountHUF`, ROUND(r.`InAmountDEV` * a.`CurrencyRate`, 2) AS `InAmountHUF_Account`,
    ROUND(r.`OutAmountDEV` * a.`CurrencyRate`, 2) AS `OutAmountHUF_Account`
  FROM `GLRows` r JOIN `GLHeader` g ON g.`Oid` = r.`GLHeader`
    JOIN (SELECT ar.`Customer`, ar.`PartnerType`, ar.`ConnectInfo`, MIN(ah.`DateExecution`) AS `DateExecution`,
            MIN(ah.`CurrencyName`) AS `CurrencyName`, SUM(ar.`AmountDEV`) AS `AmountDEV`, SUM(ar.`AmountHUF`) / SUM(ar.`AmountDEV`) AS `CurrencyRate`
          FROM `GLRows` ar JOIN `GLHeader` ah ON ah.`Oid` = ar.`GLHeader`
          WHERE ah.`ObjectType` = (SELECT `OID` FROM `XPObjectType` WHERE `TypeName` = 'AlroNix.Module.GLAccounts') AND ar.`CashType` = 0 AND ar.`AmountDEV` <> 0 AND ar.`GCRecord` IS NULL AND ah.`GCRecord` IS NULL
          GROUP BY ar.`Customer`, ar.`PartnerType`, ar.`ConnectInfo`) a
      ON a.`Customer` = r.`Customer` AND a.`PartnerType` = r.`PartnerType` AND a.`ConnectInfo` = r.`ConnectInfo`
    LEFT JOIN (SELECT pr.`Customer`, pr.`PartnerType`, pr.`ConnectInfo`, SUM(pr.`InAmountDEV` + pr.`OutAmountDEV`) AS `PaidDEV`
          FROM `GLRows` pr JOIN `GLHeader` ph ON ph.`Oid` = pr.`GLHeader`
          WHERE ph.`GLDocumentType` IN (2, 3) AND pr.`GCRecord` IS NULL AND ph.`GCRecord` IS NULL
          GROUP BY pr.`Customer`, pr.`PartnerType`, pr.`ConnectInfo`) q
      ON q.`Customer` = r.`Customer` AND q.`PartnerType` = r.`PartnerType` AND q.`ConnectInfo` = r.`ConnectInfo`
    LEFT JOIN `GLBank` gb ON gb.`Oid` = g.`Oid` LEFT JOIN `GLCassa` gc ON gc.`Oid` = g.`Oid` LEFT JOIN `GLCompensation` gm ON gm.`Oid` = g.`Oid`
  WHERE g.`GLDocumentType` IN (2, 3) AND r.`PartnerType` IN (0, 1) AND r.`CashType` = 0 AND r.`GLRowsRateDiff` IS NULL
    AND COALESCE(gb.`GLHeader_RateDiff`, gc.`GLHeader_RateDiff`, gm.`GLHeader_RateDiff`) IS NULL
    AND (r.`InAmountDEV` <> 0 OR r.`OutAmountDEV` <> 0) AND a.`CurrencyRate` <> g.`CurrencyRate`
    AND r.`GCRecord` IS NULL AND g.`GCRecord` IS NULL) x;
