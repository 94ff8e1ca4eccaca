-- Two proposals with site visits due, for the example.
INSERT INTO dbo.message (msgid, msgclsid, msgsubclsid, msgtypid, msgsubtypid) VALUES (1, 6, 1, 6, 0), (2, 6, 1, 6, 0);
INSERT INTO dbo.message$actionitem (actionid, details, startdate, enddate, actionstatus)
  VALUES (1, 'Owner away', '2024-03-04', NULL, 1), (2, '', '2024-03-08', '2024-03-09', 2);
INSERT INTO dbo.message_flow (flowid, msgid, remarks) VALUES (1, 2, 'Site visited');
INSERT INTO dbo.bppmc_templateproposals (proposalid, actionid, bcpno, dename, deid, inwarddate, casedept, casetrack)
  VALUES (1, 1, 'BCP/1/2024', 'A. Rao', 7, '2024-02-01', 'BP', 'RT'), (2, 2, 'BCP/2/2024', 'S. Iyer', 8, '2024-02-05', 'BP', 'RT');
