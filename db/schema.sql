-- The database of the permission system that the reports read, in its plainest working form for
-- PostgreSQL (schema dbo). Views whose definition the code does not show are plain tables of their columns.

-- Tables (one column a line, leading commas).
CREATE TABLE dbo.message (
  msgid integer
, msgclsid integer
, msgsubclsid integer
, msgtypid integer
, msgsubtypid integer
, state integer
, msgcreatedt timestamp
, lastmodified timestamp
, startdate timestamp
, statusdate timestamp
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
, pahlname varchar(100)
, applicantname varchar(100)
, applicantaddress varchar(200)
, architecttypename varchar(100)
, architectid integer
, wardid integer
, proposedproject varchar(50)
, casesubtype integer
);

CREATE TABLE dbo.bppmc_templatesanctions (
  proposalid integer
, ccno varchar(50)
);

CREATE TABLE dbo.record$holiday (
  holidaydate timestamp
);

CREATE TABLE dbo.message_flow_target (
  flowid integer
, targetid integer
);

CREATE TABLE dbo.person (
  personid integer
, name varchar(100)
, email varchar(100)
, mobile varchar(20)
);

CREATE TABLE dbo.bp_proposal_annexurea2 (
  proposalid integer
, proposalfloorarea numeric
);

CREATE TABLE dbo.bptmc_budgetmaster (
  budgetcode integer
, parentid integer
);

CREATE TABLE dbo.c_casedetails (
  caseid integer
, caseno varchar(50)
, casetype varchar(50)
, petitionertype varchar(50)
, petitionerid integer
, petitionername varchar(100)
, respondenttype varchar(50)
, respondentid integer
, respondentname varchar(100)
, reason varchar(500)
, filedon timestamp
, demandtype varchar(50)
, amount numeric
, caseagainst varchar(100)
, caseonofficeid integer
, workname varchar(200)
, empid integer
, financialyear varchar(20)
, status varchar(50)
, remarks varchar(500)
, createdofficeid integer
);

CREATE TABLE dbo.bp_flatdetails (
  proposalid integer
, flatno varchar(50)
, flatarea numeric
);

CREATE TABLE dbo.bp_proposalmessages (
  messageid integer
, proposalid integer
);

CREATE TABLE dbo.record$location (
  locationid integer
, locationname varchar(100)
, locationtype integer
);

CREATE TABLE dbo.bp_misc (
  id integer
, parentid integer
, type integer
, code integer
, description varchar(200)
);

CREATE TABLE dbo.bptmc_buildinghead (
  buildingheadid integer
, proposalid integer
);

CREATE TABLE dbo.bptmc_buildingdetails (
  buildingheadid integer
, buildinguse integer
, buildingsubuse integer
);

CREATE TABLE dbo.bp_colony_plots (
  plotid integer
, landuse integer
);

CREATE TABLE dbo.bptmc_templatechallan (
  challanid integer
, proposalid integer
, challandate timestamp
, verificationdate timestamp
);

CREATE TABLE dbo.bptmc_challanbudgetdetails (
  challanid integer
, budgetid integer
, amount numeric
);

CREATE TABLE dbo.bptmc_reconcilchallan (
  challanid integer
, receiptno varchar(50)
, reconciledate timestamp
);

CREATE TABLE dbo.b_projectdetails (
  proposalid integer
, docid integer
, title varchar(200)
, revisionno integer
, fileno varchar(50)
, tempno varchar(50)
, proposaldate timestamp
, approvedon timestamp
, approvedbyid integer
, createdofficeid integer
, developername varchar(100)
, developeraddress varchar(200)
, ownername varchar(100)
, owneraddress varchar(200)
, applicantid integer
, casetype varchar(50)
, applicationtype varchar(50)
, projecttype varchar(50)
, proposaltype integer
, casetrack varchar(20)
);

CREATE TABLE dbo.bp_proposal_status (
  proposalid integer
, docstatus integer
, docreceivedate timestamp
, docsubstatus integer
, remark varchar(500)
);

CREATE TABLE dbo.b_colony_plots (
  proposalid integer
, plotarea numeric
);

CREATE TABLE dbo.b_project_annexurea1 (
  proposalid integer
);

CREATE TABLE dbo.b_sanctionplots (
  proposalid integer
, plotid integer
, plotsubuse varchar(100)
, grossplotarea numeric
, netplotarea numeric
, ischeckby integer
);

CREATE TABLE dbo.b_siteinformation (
  proposalid integer
, field2 varchar(100)
, field3 varchar(100)
, field6 varchar(100)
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

CREATE TABLE dbo.vw_challanreport (
  challanno varchar(50)
, challandate timestamp
, receiptno varchar(50)
, reconciledate timestamp
, bcpno varchar(50)
, inwarddate timestamp
, plotno varchar(50)
, finalplotno varchar(50)
, hissano varchar(50)
, ctsno varchar(50)
, tikano varchar(50)
, gutno varchar(50)
, ownername varchar(100)
, ownerfname varchar(100)
, pahlname varchar(100)
, architectname varchar(100)
, challanamount numeric
, paidamount numeric
, challanstatus integer
, verificationdate timestamp
, sector integer
, casetype varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, wardid integer
, casesubtype integer
);

CREATE TABLE dbo.vw_genrptsectorwise (
  proposalid integer
, docid integer
, vpno varchar(50)
, bcpno varchar(50)
, plotno varchar(50)
, finalplotno varchar(50)
, hissano varchar(50)
, ctsno varchar(50)
, tikano varchar(50)
, gutno integer
, casetype integer
, casesubtype integer
, sanctiontype integer
, revno integer
, architectname varchar(100)
, architecttypename varchar(100)
, ownername varchar(100)
, pahlname varchar(100)
, pahfname varchar(100)
, applicantname varchar(100)
, applicantaddress varchar(200)
, sector integer
, wardid integer
, areacode integer
, pahpeth varchar(50)
, district varchar(100)
, spa varchar(100)
, indusarea varchar(100)
, sectorvillage varchar(100)
, locatedat varchar(100)
, ccno varchar(50)
, ccdate timestamp
, no_of_daysccdate integer
, approveddate timestamp
, inwarddate timestamp
, cc_pemit_flag integer
, proposaltype varchar(50)
, proposedproject varchar(50)
, proposalstatus integer
, sanactioncase integer
, totalresi_nonresi numeric
, fsiresidential numeric
, fsinonresidential numeric
, resitenaments integer
, nonresioffices integer
, nonresishops integer
, nonresiunits integer
, plintharea numeric
, openspacearea numeric
, plotarea numeric
);

CREATE TABLE dbo.vw_gensummaryreport (
  proposalid integer
, inwarddate timestamp
, inwardyearint integer
, monthyear varchar(20)
, ward varchar(100)
, timespend integer
, totalinward integer
, totalsanctioned integer
, totalinprocess integer
, totalapproved integer
, totalnotapproved integer
);

CREATE TABLE dbo.vw_weeklyreport (
  wardid integer
, areacode integer
, inwarddate timestamp
, totalinward integer
, totalinprocess integer
, totalrejected integer
, totalscrutinized integer
, totalapproved integer
, totalresubmit integer
, totalnotinformat integer
);

CREATE TABLE dbo.vw_resubmissionreport (
  wardid integer
, areacode integer
, inwarddate timestamp
, totalinward integer
, totalinprocess integer
, totalrejected integer
, totalscrutinized integer
, totalapproved integer
, totalresubmit integer
, totalnotinformat integer
);

CREATE TABLE dbo.vw_revenuesummaryreport (
  monthyear varchar(20)
, monthyearint integer
, id1 numeric
, id2 numeric
, id3 numeric
, id4 numeric
, id5 numeric
, receiptgenerated varchar(50)
, casetype varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, sector integer
, wardid integer
, verificationdate timestamp
);

CREATE TABLE dbo.vw_abstractreport (
  monthyear varchar(20)
, monthyearint integer
, id1 numeric
, id2 numeric
, id3 numeric
, id7 numeric
, id12 numeric
, id17 numeric
, id22 numeric
, receiptgenerated varchar(50)
, casetype varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, sector integer
, wardid integer
, verificationdate timestamp
);

CREATE TABLE dbo.vw_efficencyreport (
  msgid integer
, msgcreatedt timestamp
, inwarddate timestamp
, outwarddate timestamp
, targetdesignationid integer
, targetid integer
, timetakenindays integer
, flowsequenceno integer
, inwardno varchar(50)
);

CREATE TABLE dbo.vw_proposalinfo (
  docid integer
, bcpno varchar(50)
, casetype varchar(50)
, revno integer
, proposalstatus varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, sector integer
, wardid integer
, proposalinwarddate timestamp
);

CREATE TABLE dbo.vw_gisreport (
  proposalid integer
, vpno varchar(50)
, docid integer
, casetype varchar(50)
, revno integer
, inwarddate timestamp
, areacode integer
, areaname varchar(100)
, wardname varchar(100)
, dpaname varchar(100)
, totalnooftenements integer
, heightofbuilding numeric
, plotno varchar(50)
, finalplotno varchar(50)
, hissano varchar(50)
, ctsno varchar(50)
, tikano varchar(50)
, gutno varchar(50)
, ownername varchar(100)
, pahlname varchar(100)
, architectname varchar(100)
, plotarea numeric
, totalbuilduparea numeric
, buildingusegroup varchar(100)
, permissiblefsi numeric
, plintharea numeric
, proposaltype varchar(50)
, proposedproject varchar(50)
, wardid integer
, sector integer
, ccdate timestamp
);

-- Views whose definition the code shows (CreateViewForRevenue_ZALVERO alters this one with its filters).
CREATE VIEW dbo.vw_revenuereport AS
SELECT a.challandate, a.challanid
     , upper(substring(datename('month', a.verificationdate), 1, 3)) + ' ' + datename('year', a.verificationdate) AS monthyear
     , CAST((datepart('yyyy', a.verificationdate) * 100 + datepart('m', a.verificationdate)) AS int) AS monthyearint
     , prop.inwarddate, prop.areacode AS sector, prop.wardid AS wardid, prop.proposaltype, prop.casetype
     , prop.proposedproject AS proposedproject, gutno
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 1) AS id1
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 2) AS id2
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 3) AS id3
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 4) AS id4
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 5) AS id5
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 6) AS id6
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 7) AS id7
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 8) AS id8
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 9) AS id9
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 10) AS id10
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 11) AS id11
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 12) AS id12
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 13) AS id13
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 14) AS id14
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 15) AS id15
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 16) AS id16
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 17) AS id17
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 18) AS id18
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 19) AS id19
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 20) AS id20
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 21) AS id21
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 22) AS id22
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 23) AS id23
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 24) AS id24
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 25) AS id25
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 26) AS id26
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 27) AS id27
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 28) AS id28
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 29) AS id29
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 30) AS id30
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 31) AS id31
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 32) AS id32
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 33) AS id33
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 34) AS id34
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 35) AS id35
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 36) AS id36
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 37) AS id37
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 38) AS id38
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 39) AS id39
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 40) AS id40
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 41) AS id41
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 42) AS id42
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 43) AS id43
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 44) AS id44
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 45) AS id45
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 46) AS id46
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 47) AS id47
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 48) AS id48
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 49) AS id49
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 50) AS id50
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 51) AS id51
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 52) AS id52
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 53) AS id53
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 54) AS id54
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 55) AS id55
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 56) AS id56
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 57) AS id57
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 58) AS id58
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 59) AS id59
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 60) AS id60
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 61) AS id61
     , (SELECT sum(amount) FROM dbo.bptmc_challanbudgetdetails b WHERE b.challanid = a.challanid AND budgetid = 62) AS id62
     , a.verificationdate, rc.receiptno, rc.reconciledate, isnull(rc.receiptno, 'N') AS receiptgenerated
FROM dbo.bptmc_templatechallan a
INNER JOIN dbo.bppmc_templateproposals prop ON a.proposalid = prop.proposalid
LEFT OUTER JOIN dbo.bptmc_reconcilchallan rc ON a.challanid = rc.challanid
WHERE inwarddate > '06-1-2010 00:00:00.000';

-- Functions.
-- getHoliday: the number of holidays between the two dates, whichever comes first.
CREATE FUNCTION dbo.getholiday(timestamp, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM dbo.record$holiday
  WHERE holidaydate::date BETWEEN least($1, $2)::date AND greatest($1, $2)::date $$;

-- isWorkingDay: the date itself, or the first day after it that is no holiday.
CREATE FUNCTION dbo.isworkingday(timestamp) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT min(d) FROM generate_series($1, $1 + interval '366 days', interval '1 day') d
  WHERE NOT EXISTS (SELECT 1 FROM dbo.record$holiday h WHERE h.holidaydate::date = d::date) $$;

-- getCaseType, getApplicationType, getProjectType: the proposal's case, application and project type.
CREATE FUNCTION dbo.getcasetype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT casetype FROM dbo.b_projectdetails WHERE proposalid = $1 $$;

CREATE FUNCTION dbo.getapplicationtype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT applicationtype FROM dbo.b_projectdetails WHERE proposalid = $1 $$;

CREATE FUNCTION dbo.getprojecttype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT projecttype FROM dbo.b_projectdetails WHERE proposalid = $1 $$;

-- getProposalStatus: the state of the proposal's message (1 in process, 2 rejected, 3 approved).
CREATE FUNCTION dbo.getproposalstatus(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT CASE m.state WHEN 1 THEN 'In Process' WHEN 2 THEN 'Rejected' WHEN 3 THEN 'Approved' ELSE '--' END
  FROM dbo.b_projectdetails bp JOIN dbo.message m ON m.msgid = bp.docid WHERE bp.proposalid = $1 $$;

-- getProposalEnteredDate: when the proposal's message (its DocId) was created.
CREATE FUNCTION dbo.getproposalentereddate(integer) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT msgcreatedt FROM dbo.message WHERE msgid = $1 $$;

-- getTotalPendingDaysByMsgId: days from the message's start to its approval or rejection, or to today while in process.
CREATE FUNCTION dbo.gettotalpendingdaysbymsgid(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN state IN (2, 3) THEN statusdate ELSE localtimestamp END::date - startdate::date
  FROM dbo.message WHERE msgid = $1 $$;

-- ProposalPendingConsole: the person whom the message's latest flow went to.
CREATE FUNCTION dbo.proposalpendingconsole(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT p.name FROM dbo.message_flow mf JOIN dbo.message_flow_target mft ON mft.flowid = mf.flowid
  JOIN dbo.person p ON p.personid = mft.targetid WHERE mf.msgid = $1 ORDER BY mf.flowid DESC LIMIT 1 $$;

-- getPropertyAddress: the site's plot, survey and CTS numbers.
CREATE FUNCTION dbo.getpropertyaddress(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT concat_ws(', ', field2, field3, field6) FROM dbo.b_siteinformation WHERE proposalid = $1 $$;

-- getPlotUse: the description of the plot's land use.
CREATE FUNCTION dbo.getplotuse(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT m.description FROM dbo.bp_colony_plots c JOIN dbo.bp_misc m ON m.id = c.landuse WHERE c.plotid = $1 $$;

-- PendinDaysCount(working days?, state, start, to): days an in-process (state 1) message has waited up to the
-- date, less the holidays between when the first argument is 1.
CREATE FUNCTION dbo.pendindayscount(integer, integer, timestamp, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN $2 = 1 THEN $4::date - $3::date - CASE WHEN $1 = 1 THEN dbo.getholiday($3, $4) ELSE 0 END ELSE 0 END $$;

-- ReferbackMailFile: how often the proposal's messages started in the period went back to its architect.
CREATE FUNCTION dbo.referbackmailfile(integer, timestamp, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM dbo.bp_proposalmessages bpm JOIN dbo.message m ON m.msgid = bpm.messageid
  JOIN dbo.message_flow mf ON mf.msgid = m.msgid JOIN dbo.message_flow_target mft ON mft.flowid = mf.flowid
  JOIN dbo.bppmc_templateproposals bp ON bp.proposalid = bpm.proposalid
  WHERE bpm.proposalid = $1 AND mft.targetid = bp.architectid AND m.startdate BETWEEN $2 AND $3 $$;

-- ReferbackProcess: how many of those messages (processes) went back to the architect at least once.
CREATE FUNCTION dbo.referbackprocess(integer, timestamp, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(DISTINCT m.msgid)::int FROM dbo.bp_proposalmessages bpm JOIN dbo.message m ON m.msgid = bpm.messageid
  JOIN dbo.message_flow mf ON mf.msgid = m.msgid JOIN dbo.message_flow_target mft ON mft.flowid = mf.flowid
  JOIN dbo.bppmc_templateproposals bp ON bp.proposalid = bpm.proposalid
  WHERE bpm.proposalid = $1 AND mft.targetid = bp.architectid AND m.startdate BETWEEN $2 AND $3 $$;

-- Procedures.
-- Pro_ProposalSummary(location, from, to[, proposal type (-1 all)][, case track ('' all)]): the location's
-- proposals of the period by the state of their message. A fourth argument in quotes is the case track.
CREATE FUNCTION dbo.pro_proposalsummary(integer, timestamp, timestamp, integer DEFAULT -1, text DEFAULT '')
RETURNS TABLE(locationid integer, locationname varchar, totalproposals integer, inprocess integer, approved integer, rejected integer)
LANGUAGE sql STABLE AS $$
  SELECT rl.locationid, rl.locationname, count(*)::int, (count(*) FILTER (WHERE m.state = 1))::int
       , (count(*) FILTER (WHERE m.state = 3))::int, (count(*) FILTER (WHERE m.state = 2))::int
  FROM dbo.b_projectdetails bp JOIN dbo.message m ON m.msgid = bp.docid
  JOIN dbo.record$location rl ON rl.locationid = bp.createdofficeid
  WHERE bp.createdofficeid = $1 AND bp.proposaldate BETWEEN $2 AND $3
    AND ($4 = -1 OR bp.proposaltype = $4) AND ($5 = '' OR bp.casetrack = $5)
  GROUP BY rl.locationid, rl.locationname $$;

CREATE FUNCTION dbo.pro_proposalsummary(integer, timestamp, timestamp, text)
RETURNS TABLE(locationid integer, locationname varchar, totalproposals integer, inprocess integer, approved integer, rejected integer)
LANGUAGE sql STABLE AS 'SELECT * FROM dbo.pro_proposalsummary($1, $2, $3, -1, $4)';

-- Pro_AreaWisePendency(location, from, to[, proposal type (-1 all)][, case track ('' all)]): the location's
-- proposals of the period still in process (state 1) and the longest wait in days.
CREATE FUNCTION dbo.pro_areawisependency(integer, timestamp, timestamp, integer DEFAULT -1, text DEFAULT '')
RETURNS TABLE(locationid integer, locationname varchar, pendingcases integer, maxpendingdays integer)
LANGUAGE sql STABLE AS $$
  SELECT rl.locationid, rl.locationname, count(*)::int, max(localtimestamp::date - m.startdate::date)
  FROM dbo.b_projectdetails bp JOIN dbo.message m ON m.msgid = bp.docid
  JOIN dbo.record$location rl ON rl.locationid = bp.createdofficeid
  WHERE bp.createdofficeid = $1 AND bp.proposaldate BETWEEN $2 AND $3 AND m.state = 1
    AND ($4 = -1 OR bp.proposaltype = $4) AND ($5 = '' OR bp.casetrack = $5)
  GROUP BY rl.locationid, rl.locationname $$;

-- PendencyAbstract_Pro(days, location type, 'id,id,...'): for each listed location of that type, its proposals
-- in process (state 1) and how many of them have waited longer than the days.
CREATE FUNCTION dbo.pendencyabstract_pro(integer, integer, text)
RETURNS TABLE(locationid integer, locationname varchar, pendingcases integer, pendingbeyond integer)
LANGUAGE sql STABLE AS $$
  SELECT rl.locationid, rl.locationname, count(m.msgid)::int
       , (count(m.msgid) FILTER (WHERE localtimestamp::date - m.startdate::date > $1))::int
  FROM dbo.record$location rl
  LEFT JOIN dbo.b_projectdetails bp ON bp.createdofficeid = rl.locationid
  LEFT JOIN dbo.message m ON m.msgid = bp.docid AND m.state = 1
  WHERE rl.locationtype = $2 AND rl.locationid = ANY (string_to_array($3, ',')::int[])
  GROUP BY rl.locationid, rl.locationname ORDER BY rl.locationid $$;
