-- The database of the permission system that the reports read, in its plainest working form for
-- PostgreSQL (schema dbo). Views whose definition the code does not show are plain tables of their columns.

-- Tables (one column a line, leading commas).
CREATE TABLE dbo.message (
  msgid integer
, msgclsid integer
, msgsubclsid integer
, msgtypid integer
, msgsubtypid integer
, msgcreatedt timestamp
, startdate timestamp
, state integer
, currentdesignationid integer
);

CREATE TABLE dbo.message$actionitem (
  actionid integer
, details varchar(500)
, startdate timestamp
, enddate timestamp
, actionstatus integer
);

CREATE TABLE dbo.message_flow (
  flowid integer
, msgid integer
, remarks varchar(500)
);

CREATE TABLE dbo.bppmc_templateproposals (
  proposalid integer
, docid integer
, actionid integer
, bcpno varchar(50)
, tempno varchar(50)
, inwarddate timestamp
, deid integer
, dename varchar(100)
, eeid integer
, eename varchar(100)
, biid integer
, plotno varchar(50)
, hissano varchar(50)
, tikano varchar(50)
, gutno varchar(50)
, ctsno varchar(50)
, finalplotno varchar(50)
, casedept varchar(20)
, casetrack varchar(20)
, areacode integer
, casetype varchar(50)
, proposaltype varchar(50)
, plotarea numeric
, approvaldate timestamp
, ownerfname varchar(100)
, ownermname varchar(100)
, ownerlname varchar(100)
, applicantname varchar(200)
, owneraddrress varchar(500)
, architectid integer
, architecttypename varchar(200)
, proposalstatus integer
, reservationid integer
, autodcrrunkey varchar(50)
, totalfsi numeric
);

CREATE TABLE dbo.bppmc_templatesanctions (
  proposalid integer
, ccno varchar(50)
);

CREATE TABLE dbo.record$holiday (
  holidaydate timestamp
);

CREATE TABLE dbo.record$location (
  locationid integer
, locationname varchar(100)
, locationshortname varchar(20)
, parentlocationid integer
);

CREATE TABLE dbo.message_flow_target (
  msgid integer
, flowid integer
, targetid integer
, targetpostid integer
, sentdate timestamp
);

CREATE TABLE dbo.person (
  personid integer
, postid integer
, name varchar(200)
, designid integer
);

CREATE TABLE dbo.designation (
  designationid integer
, designationname varchar(100)
);

CREATE TABLE dbo.bp_proposal_status (
  proposalid integer
, docreceivedate timestamp
, dwgsubstatus integer
, dwgremark varchar(500)
, docsubstatus integer
, sitesubstatus integer
);

CREATE TABLE dbo.b_proposalchallans (
  proposalid integer
, challantype integer
, paymentstatus integer
);

CREATE TABLE dbo.b_projectdetails (
  proposalid integer
, docid integer
, createdofficeid integer
, ownername varchar(200)
, tempno varchar(50)
, fileno varchar(50)
, casetrack varchar(20)
, approvedon timestamp
, applicantid integer
, casetype integer
);

CREATE TABLE dbo.message$document (
  docid integer
, remarks varchar(500)
, ischeckedout integer
);

CREATE TABLE dbo.b_colony_plots (
  proposalid integer
, iscornerplot integer
);

CREATE TABLE dbo.bp_sanctiondetails (
  proposalid integer
, cc_pemit_flag integer
, ccno varchar(50)
);

CREATE TABLE dbo.b_firmdetails (
  firmid integer
, firmname varchar(200)
);

CREATE TABLE dbo.templocation (
  zoneid integer
, zonename varchar(100)
, wardname varchar(100)
);

CREATE TABLE dbo.tdr_transactionsummary (
  proposalid integer
, drcno varchar(50)
, trno varchar(50)
, trarea numeric
, firmid integer
, drctype integer
, applicationtype integer
, isbaseline integer
, trstatus integer
, trtype integer
, trdate timestamp
);

CREATE TABLE dbo.b_sanctionplots (
  proposalid integer
, plotid integer
, plotno varchar(50)
);

CREATE TABLE dbo.b_sanctionbuildings (
  plotid integer
, buildingid integer
);

CREATE TABLE dbo.b_sanctionbuildinguse (
  buildingid integer
, fsi numeric
);

-- Views (plain tables).
CREATE TABLE dbo.vw_recordlocation (
  locationid integer
, locationname varchar(100)
, locationshortname varchar(20)
);

CREATE TABLE dbo.vw_efficiency (
  area integer
, bcpno varchar(50)
, dename varchar(100)
, eename varchar(100)
, deid integer
, eeid integer
, casetrack varchar(20)
, casedept varchar(20)
, proposaltype varchar(50)
, totalcasesapproved integer
, timetakenforapproval integer
, timetakenforapprovalincholiday integer
, holidays integer
, approveddate timestamp
, proposalinwarddate timestamp
, sanctiondate timestamp
);

CREATE TABLE dbo.vw_areawisesummary (
  zonename varchar(100)
, zoneid integer
, areaname varchar(100)
, areacode integer
, totalinward integer
, inprocess integer
, planapprove integer
, approved integer
, rejected integer
, docrejected integer
, docreceivedate timestamp
, casetype integer
);

CREATE TABLE dbo.vw_areawisesummarypcc (
  zonename varchar(100)
, zoneid integer
, areaname varchar(100)
, areacode integer
, totalinward integer
, inprocess integer
, planapprove integer
, approved integer
, rejected integer
, docreceivedate timestamp
, casetype integer
);

CREATE TABLE dbo.vw_areawisesummaryocc (
  zonename varchar(100)
, zoneid integer
, areaname varchar(100)
, areacode integer
, totalinward integer
, inprocess integer
, planapprove integer
, approved integer
, rejected integer
, docreceivedate timestamp
, casetype integer
);

CREATE TABLE dbo.vw_officerdcrcellpendency (
  locationname varchar(100)
, locationid integer
, areacode integer
, plotpending integer
, plotreject integer
, plotverify integer
, scrutinypending integer
, faildinrules integer
, scrutinycannotdone integer
, se integer
, bc integer
, bo integer
, totalrejected integer
, totalapproved integer
, consultant integer
, inwarddate timestamp
);

CREATE TABLE dbo.vwoverdueproposal (
  areacode integer
, locationname varchar(100)
, locationshortname varchar(20)
, hrs integer
, days1 integer
, days2 integer
, docreceivedate timestamp
);

CREATE TABLE dbo.vw_architectproposalsummary (
  architectid integer
, architectname varchar(200)
, totalinward integer
, inprocess integer
, planapprove integer
, approved integer
, rejected integer
, docrejected integer
, docreceivedate timestamp
, zoneid integer
, areacode integer
, casetype integer
);

CREATE TABLE dbo.vw_proposalduration (
  zoneid integer
, zonename varchar(100)
, totalinward integer
, in7days integer
, in15days integer
, in21days integer
, in30days integer
, in60days integer
, in61days integer
, docreceivedate timestamp
, inwarddate timestamp
, approvaldate timestamp
, architectid integer
, areacode integer
, proposalstatus integer
, dwgsubstatus integer
, casetype integer
);

-- A pivot by budget head: one column a head, named by its id (the callers pick them, e.g. [4], the premium).
CREATE TABLE dbo.vw_pivotpremiumrevenuereport (
  proposalid integer
, bcpno varchar(50)
, challandate timestamp
, challanno varchar(50)
, inwarddate timestamp
, paymentdate timestamp
, receiptno varchar(50)
, challantype integer
, architecttypename varchar(200)
, ownerfname varchar(100)
, applicantname varchar(200)
, challanstatus integer
, areacode integer
, "4" numeric
);

CREATE TABLE dbo.vw_monthlypending (
  monthyear varchar(20)
, years integer
, months integer
, totalinward integer
, days15 integer
, days21 integer
, days30 integer
, days45 integer
, days60 integer
, days61 integer
, docreceivedate timestamp
);

CREATE TABLE dbo.vw_officerwisependency (
  designid integer
, name varchar(200)
, postid integer
, totalinward integer
, below30days integer
, above30days integer
, areacode integer
, docreceivedate timestamp
);

CREATE TABLE dbo.vw_casewiseofficerpendency (
  designid integer
, name varchar(200)
, postid integer
, casetype varchar(50)
, casetypeid integer
, dcrcellofficername varchar(200)
, totalinward integer
, below30days integer
, above30days integer
, docreceivedate timestamp
);

CREATE TABLE dbo.vw_summeryreport (
  totalinward integer
, totalinprocess integer
, totalrejected integer
, totalapproved integer
, iscornerplot integer
, startdate timestamp
);

CREATE TABLE dbo.vw_dcrcellsummeryreport (
  totalinward integer
, totconversionpending integer
, totsecrutinypending integer
, totpassinrule integer
, totprintingpending integer
, totfailedinrules integer
, totsecrutinycannotdone integer
, totscrutinydone integer
, totprintingdone integer
, iscornerplot integer
, startdate timestamp
);

CREATE TABLE dbo.vw_officerpendingproposals (
  locationname varchar(100)
, createdofficeid integer
, inwardclerk integer
, de integer
, je integer
, ae integer
, ce integer
, comm integer
, iscornerplot integer
, startdate timestamp
);

CREATE TABLE dbo.vw_senioritylist (
  proposalid integer
, fileno varchar(50)
, tempno varchar(50)
, docreceivedate timestamp
, casetype varchar(50)
, officername varchar(200)
, designationname varchar(100)
, currentlocation varchar(100)
);

CREATE TABLE dbo.vw_consolewisedetail (
  consolename varchar(200)
, postid integer
, designid integer
, totalinward integer
, hardcopynotreceived integer
, inprocess integer
, rejected integer
, approved integer
, finalapproved integer
, msgcreatedt timestamp
);

CREATE TABLE dbo.vw_tdrsummary (
  locationname varchar(100)
, locationshortname varchar(20)
, trarea numeric
, sector1 numeric
, sector2 numeric
, sector2c numeric
, sector2p numeric
, sector3 numeric
, sector4 numeric
, sector5 numeric
, sector6 numeric
, sector7 numeric
, sector8 numeric
, sector9 numeric
, sector10 numeric
, sector11 numeric
);

CREATE TABLE dbo.vw_monthlyrevenuezonewise (
  monthyear varchar(20)
, monthyearint integer
, east numeric
, west numeric
, north numeric
, south numeric
, central numeric
, proposaltype varchar(50)
, casetype varchar(50)
, wardid integer
, verificationdate timestamp
, sector integer
, ownerpeth varchar(100)
);

CREATE TABLE dbo.vw_reservationallotment (
  locationname varchar(100)
, locationshortname varchar(20)
, resno varchar(50)
, reservation_area numeric
, tdrarea numeric
, maarea numeric
, crz_details varchar(200)
, development_status varchar(200)
, locationid integer
, reservation_type integer
);

CREATE TABLE dbo.vw_pendingproposals (
  division varchar(100)
, ward varchar(100)
, inwardclerk integer
, munisurveyor integer
, je integer
, ae integer
, dyce integer
, atp integer
, dycp integer
, adtp integer
, dmc integer
, comm integer
, proposaltype varchar(50)
, casetype integer
, wardid integer
, inwarddate timestamp
, areacode integer
, plotarea numeric
);

-- Functions.
-- getHoliday: the number of holidays between the two dates, whichever comes first.
CREATE FUNCTION dbo.getholiday(timestamp, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM dbo.record$holiday
  WHERE holidaydate::date BETWEEN least($1, $2)::date AND greatest($1, $2)::date $$;

-- isWorkingDay: the date itself, or the first day after it that is no holiday.
CREATE FUNCTION dbo.isworkingday(timestamp) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT min(d) FROM generate_series($1, $1 + interval '366 days', interval '1 day') d
  WHERE NOT EXISTS (SELECT 1 FROM dbo.record$holiday h WHERE h.holidaydate::date = d::date) $$;

-- GetCaseType: the case type of a proposal by name (1 New, 2 Revised, as Reports.26 spells them out).
CREATE FUNCTION dbo.getcasetype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT CASE c WHEN '1' THEN 'New' WHEN '2' THEN 'Revised' ELSE c END
  FROM (SELECT coalesce((SELECT casetype FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1),
                        (SELECT casetype::varchar FROM dbo.b_projectdetails WHERE proposalid = $1 LIMIT 1)) c) x $$;

-- GetProposalStatus: the status of a proposal by name (Reports.ProposalStatus: 1 In Process, 2 Rejected,
-- 3 Approved); a proposal of B_ProjectDetails has the state of its message.
CREATE FUNCTION dbo.getproposalstatus(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT CASE s WHEN 1 THEN 'In Process' WHEN 2 THEN 'Rejected' WHEN 3 THEN 'Approved' ELSE s::varchar END
  FROM (SELECT coalesce((SELECT proposalstatus FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1),
                        (SELECT m.state FROM dbo.b_projectdetails b JOIN dbo.message m ON m.msgid = b.docid
                         WHERE b.proposalid = $1 LIMIT 1)) s) x $$;

-- GetProposalType: the proposal type of a proposal.
CREATE FUNCTION dbo.getproposaltype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT proposaltype FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1 $$;

-- getPropertyAddress: the plot numbers of a proposal's property and its area, or else the numbers of its
-- sanctioned plots.
CREATE FUNCTION dbo.getpropertyaddress(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT coalesce(
    (SELECT concat_ws(', ', 'Plot No ' || nullif(p.plotno, ''), 'Final Plot No ' || nullif(p.finalplotno, ''),
                      'CTS No ' || nullif(p.ctsno, ''), 'Gut No ' || nullif(p.gutno, ''),
                      'Hissa No ' || nullif(p.hissano, ''), 'Tika No ' || nullif(p.tikano, ''), l.locationname)
     FROM dbo.bppmc_templateproposals p LEFT JOIN dbo.record$location l ON l.locationid = p.areacode
     WHERE p.proposalid = $1 LIMIT 1),
    (SELECT string_agg('Plot No ' || plotno, ', ' ORDER BY plotid) FROM dbo.b_sanctionplots WHERE proposalid = $1)) $$;

-- getFSI: the total FSI of a proposal.
CREATE FUNCTION dbo.getfsi(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT totalfsi FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1 $$;

-- getBuildingFSI: the FSI of the building uses of all buildings on a proposal's sanctioned plots.
CREATE FUNCTION dbo.getbuildingfsi(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(u.fsi), 0) FROM dbo.b_sanctionplots p
  JOIN dbo.b_sanctionbuildings b ON b.plotid = p.plotid
  JOIN dbo.b_sanctionbuildinguse u ON u.buildingid = b.buildingid
  WHERE p.proposalid = $1 $$;

-- GetDCRCellOfficerName: the latest DCR cell officer (designation 8, the one the pendency lists keep apart)
-- that the proposal's file went to.
CREATE FUNCTION dbo.getdcrcellofficername(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT replace(p.name, '$', ' ') FROM dbo.bppmc_templateproposals b
  JOIN dbo.message_flow_target t ON t.msgid = b.docid
  JOIN dbo.person p ON p.personid = t.targetid
  WHERE b.proposalid = $1 AND p.designid = 8 ORDER BY t.flowid DESC LIMIT 1 $$;

-- GetCurrentDEName: the DE of the latest proposal received in the area.
CREATE FUNCTION dbo.getcurrentdename(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT dename FROM dbo.bppmc_templateproposals WHERE areacode = $1 AND dename IS NOT NULL
  ORDER BY inwarddate DESC LIMIT 1 $$;

-- CountTotalDays(proposal, received, status, drawing sub-status, approved): the days a proposal took, from
-- its receipt to its approval or rejection (status 3 or 2), or to today while it is in process.
CREATE FUNCTION dbo.counttotaldays(integer, timestamp, integer, integer, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN $3 IN (2, 3) AND $5 IS NOT NULL THEN $5::date - $2::date ELSE getdate()::date - $2::date END $$;

-- CountTotalWorkingDays(message, designation, received): the working days the file spent with officers of
-- the designation, each flow step lasting until the next step is sent (the last until today), from receipt.
CREATE FUNCTION dbo.counttotalworkingdays(integer, integer, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(*)::int
  FROM (SELECT t.sentdate, p.designid, coalesce(lead(t.sentdate) OVER (ORDER BY t.flowid), getdate()) till
        FROM dbo.message_flow_target t LEFT JOIN dbo.person p ON p.personid = t.targetid WHERE t.msgid = $1) s
  CROSS JOIN generate_series(greatest(s.sentdate, $3)::date, s.till::date - 1, interval '1 day') d
  WHERE s.designid = $2 AND NOT EXISTS (SELECT 1 FROM dbo.record$holiday h WHERE h.holidaydate::date = d::date) $$;

-- GetPendingFiles(message, received): the working days from the file's receipt to today.
CREATE FUNCTION dbo.getpendingfiles(integer, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM generate_series($2::date, getdate()::date - 1, interval '1 day') d
  WHERE NOT EXISTS (SELECT 1 FROM dbo.record$holiday h WHERE h.holidaydate::date = d::date) $$;

-- getDeveloperName(proposal, DRC): the firm that received the DRC of a transfer (a transaction of the same
-- DRC of another type than the transfer).
CREATE FUNCTION dbo.getdevelopername(integer, varchar) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT f.firmname FROM dbo.tdr_transactionsummary t JOIN dbo.b_firmdetails f ON f.firmid = t.firmid
  WHERE t.proposalid = $1 AND t.drcno = $2 AND t.trtype <> 1 ORDER BY t.trdate DESC LIMIT 1 $$;

-- APBASSummaryProcedure(location, from, to): the proposals of a location (the ward itself or the wards under
-- it) received in the range, in total and by status.
CREATE FUNCTION dbo.apbassummaryprocedure(integer, timestamp, timestamp)
  RETURNS TABLE(locationid integer, locationname varchar, totalinward integer, inprocess integer, rejected integer, approved integer)
  LANGUAGE sql STABLE AS $$
  SELECT l.locationid, l.locationname, count(p.proposalid)::int,
         (count(*) FILTER (WHERE p.proposalstatus = 1))::int, (count(*) FILTER (WHERE p.proposalstatus = 2))::int,
         (count(*) FILTER (WHERE p.proposalstatus = 3))::int
  FROM dbo.record$location l
  LEFT JOIN dbo.bppmc_templateproposals p ON p.inwarddate BETWEEN $2 AND $3 AND p.areacode IN (
    SELECT w.locationid FROM dbo.record$location w LEFT JOIN dbo.record$location w1 ON w1.locationid = w.parentlocationid
    WHERE $1 IN (w.locationid, w.parentlocationid, w1.parentlocationid))
  WHERE l.locationid = $1 GROUP BY l.locationid, l.locationname $$;
