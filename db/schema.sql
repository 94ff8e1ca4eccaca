-- The database of the permission system that the reports read, in its plainest working form for
-- PostgreSQL (schema dbo). Views whose definition the code does not show are plain tables of their columns.

-- Tables (one column a line, leading commas).
CREATE TABLE dbo.message (
  msgid integer
, msgclsid integer
, msgsubclsid integer
, msgtypid integer
, msgsubtypid integer
, msgsrcid integer
, state integer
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
, inwarddate timestamp
, outwarddate timestamp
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
, applicantname varchar(200)
, ownerfname varchar(100)
, pincode2 varchar(50)
, architecttypename varchar(200)
, sector integer
, wardid integer
, proposedproject varchar(50)
, revno integer
, casesubtype integer
, proposalstatus integer
, applicantaddress varchar(500)
, ownerpeth varchar(50)
, architectid integer
, pahmname varchar(50)
, pahlname varchar(50)
, currentstageid integer
, approvaldate timestamp
, pahaddress varchar(500)
);

CREATE TABLE dbo.bppmc_templatesanctions (
  proposalid integer
, ccno varchar(50)
);

CREATE TABLE dbo.record$holiday (
  holidaydate timestamp
);

CREATE TABLE dbo.bp_proposal_annexurea1 (
  proposalid integer
, plotactualarea numeric
, plotzone numeric
, howmanytrees numeric
, fststreetpescribedwidth numeric
, existingwidthstreet numeric
);

CREATE TABLE dbo.bp_proposal_annexurea2 (
  proposalid integer
, totalnooftenements integer
, heightofbuilding numeric
);

CREATE TABLE dbo.bp_proposal_annexureb (
  proposalid integer
);

CREATE TABLE dbo.message$document (
  docid integer
);

CREATE TABLE dbo.message_flow_target (
  msgid integer
, flowid integer
, targetid integer
, targetpostid integer
);

CREATE TABLE dbo.message_flow_attachments (
  msgid integer
, attachedfilename varchar(200)
);

CREATE TABLE dbo.bptmc_templatechallan (
  challanid integer
, proposalid integer
, challanno integer
, challandate timestamp
, verificationdate timestamp
, challanstatus integer
, challantype integer
, totalchallanamount numeric
, challanbudgetheadid integer
, paymentmode integer
, payorderno varchar(50)
, bankname varchar(100)
, branchname varchar(100)
);

CREATE TABLE dbo.bptmc_reconcilchallan (
  challanid integer
, receiptno varchar(50)
, challanamount numeric
, paymentmode integer
, payorderno varchar(50)
, bankname varchar(100)
, reconciledate timestamp
);

CREATE TABLE dbo.bptmc_challanbudgetdetails (
  challanid integer
, budgetid integer
, amount numeric
, area numeric
, helplogic varchar(500)
);

CREATE TABLE dbo.bptmc_budgetmaster (
  id integer
, parentid integer
, description varchar(200)
, budgethead varchar(50)
, type varchar(10)
);

CREATE TABLE dbo.bptmc_plotdetails (
  proposalid integer
, actionid integer
, roadwidth numeric
);

CREATE TABLE dbo.bptmc_buildinghead (
  buildingheadid integer
, proposalid integer
, areazone varchar(50)
);

CREATE TABLE dbo.bptmc_buildingdetails (
  buildingheadid integer
, buildinguse varchar(50)
, buildingheight numeric
, nooffloors integer
, noofflats integer
);

CREATE TABLE dbo.bppmc_prevsanctiondata (
  proposalid integer
, grossplotareamini numeric
, consumedfsi numeric
, zonename varchar(100)
);

CREATE TABLE dbo.bp_sanctiondetails (
  proposalid integer
, plintharea numeric
, totalresi_nonresi numeric
, ccno varchar(50)
, ccdate timestamp
);

CREATE TABLE dbo.bp_proposalactions (
  proposalactionid integer
, proposalid integer
, stagetype integer
);

CREATE TABLE dbo.bp_proposalactiondetails (
  detailid integer
, proposalactionid integer
, startdate timestamp
, enddate timestamp
, fileno varchar(50)
);

CREATE TABLE dbo.bp_proposalstages (
  stageid integer
, proposalid integer
, stagetype integer
, createdon timestamp
, remarks varchar(500)
);

CREATE TABLE dbo.bp_inwardoutward (
  id integer
, proposalid integer
, fileno integer
, notype integer
, category varchar(50)
, inwardoutwardno varchar(50)
, inwardoutwarddate timestamp
, remarks varchar(500)
, version integer
, issuedby integer
);

CREATE TABLE dbo.record$location (
  locationid integer
, parentlocationid integer
, locationname varchar(100)
, locationtype integer
);

CREATE TABLE dbo.person (
  personid integer
, postid integer
, personsubclsid integer
, designid integer
, name varchar(200)
, address varchar(500)
, mobile varchar(20)
, registrationno varchar(50)
, pannumber varchar(50)
);

CREATE TABLE dbo.exp_servicedetails (
  expid integer
, relievingdate timestamp
);

CREATE TABLE dbo.designation (
  designationid integer
);

CREATE TABLE dbo.b_proposalchallans (
  challanid integer
, proposalid integer
, challantype integer
, paymentstatus integer
, challandate timestamp
, approveddate timestamp
, sanctiondate timestamp
);

CREATE TABLE dbo.b_proposalchallanheads (
  challanid integer
, budgetid integer
, amountbyauthority numeric
);

CREATE TABLE dbo.b_proposalchallanreceipt (
  challanid integer
, paymentdate timestamp
);

CREATE TABLE dbo.b_mstbudgetheads (
  id integer
, parentid integer
, description varchar(200)
, budgethead varchar(50)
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

CREATE TABLE dbo.vw_pivotrevenuereport (
  bcpno varchar(50)
, challanno integer
, challandate timestamp
, totalchallanamount numeric
, inwarddate timestamp
, challanstatus integer
, paymentdate timestamp
, receiptno varchar(50)
, ownername varchar(200)
, challantype integer
, areacode integer
, scrutinyfees numeric
, sanctionfees numeric
);

CREATE TABLE dbo.vw_pivotrevenuereportwithparent (
  bcpno varchar(50)
, challanno integer
, challandate timestamp
, totalchallanamount numeric
, inwarddate timestamp
, challanstatus integer
, paymentdate timestamp
, receiptno varchar(50)
, ownername varchar(200)
, challantype integer
, areacode integer
, scrutinyfees numeric
, sanctionfees numeric
);

CREATE TABLE dbo.vw_genrptmouzawise (
  areacode integer
, mouza varchar(100)
, casetype varchar(50)
, buildinguse varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, nooffloors varchar(20)
, noofflats integer
, floorcount integer
, totalreceived integer
, totalapproved integer
, totalobjection integer
, totalshowcause integer
, totalrejected integer
, totalpending integer
, proposaldate timestamp
, inwarddate timestamp
, architectid integer
, pahlname varchar(50)
, division integer
, proposalstatus integer
);

CREATE TABLE dbo.vw_genrptarchitectwise (
  architectid integer
, areacode integer
, casetype varchar(50)
, buildinguse varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, nooffloors varchar(20)
, noofflats integer
, floorcount integer
, totalreceived integer
, totalapproved integer
, totalobjection integer
, totalshowcause integer
, totalrejected integer
, totalpending integer
, proposaldate timestamp
, pahlname varchar(50)
, division integer
, proposalstatus integer
);

CREATE TABLE dbo.vw_sumrevenuereport (
  banknm varchar(100)
, branchnm varchar(100)
, depositdate timestamp
, countscrutiny integer
, scrutinyfees numeric
, countfeesdevelopmentland integer
, feesfordevelopmentofland numeric
, countsanctionfees integer
, sanctionfees numeric
, countsecurityfees integer
, securitydeposit numeric
, countretentionfees integer
, retentionfees numeric
, countcompoundingfees integer
, compoundingfees numeric
, countformfees integer
, formfee numeric
, countotherfees integer
, other numeric
, countfirefightingfees integer
, firefightingcharges numeric
, countbalancescrutinyfees integer
, balancescrutinyfees numeric
, proposalstatus integer
, casetype varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, plotarea numeric
, plintharea numeric
, buildingheight numeric
, builtuparea numeric
, wardid integer
);

CREATE TABLE dbo.vw_architectsummary (
  architectid integer
, architectname varchar(200)
, registrationno varchar(50)
, pannumber varchar(50)
, personclsid integer
, personsubclsid integer
, totalinward integer
, docsubmitted integer
, noofdaysdocsubmitted integer
, docnotsubmitted integer
, noofdaysdocnotsubmitted integer
, totalobjection integer
, totalobjectiontocomplied integer
, noofdaystoobjectioncomplied integer
, totalobjectioncompliedpending integer
, noofdayspendingtocomplied integer
, totalshowcause integer
, totalshowcausetocomplied integer
, noofdaystoshowcausecomplied integer
, totalcausecompliedpending integer
, noofdayspendingtocausecomplied integer
, totaldwgsubmitted integer
, totalapproved integer
, totalrejected integer
, totalapprovedwithoutobj integer
, proposalstatus integer
, areacode integer
, casetype varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, plotarea numeric
, builtuparea numeric
, nooffloors integer
, buildinguse varchar(50)
, receiveddate timestamp
, inwarddate timestamp
);

CREATE TABLE dbo.vw_genrptofficerwise (
  targetpostid integer
, name varchar(200)
, areacode integer
, casetype varchar(50)
, buildinguse varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, totalreceived integer
, totalapproved integer
, totalobjection integer
, totalshowcause integer
, totalrejected integer
, totalsentforward integer
, totalreturnedback integer
, totalpending integer
, floorcount integer
, disposedays integer
, pendingdays integer
, approveddays integer
, plotarea numeric
, builtuparea numeric
, proposalstatus integer
, inwarddate timestamp
);

CREATE TABLE dbo.vw_filependancy (
  totalinprocess integer
, totalobjection integer
, totalshowcause integer
, totalrejected integer
, totalapproved integer
, proposalstatus integer
, areacode integer
, receivedate timestamp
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

-- ScrutinyRevenue: the challan amounts and areas booked on a budget head, one row a challan head line, for the
-- challans of the given status (-1: all) verified (or, unverified, dated) within the period; TotalInward counts files.
CREATE FUNCTION dbo.scrutinyrevenue(integer, integer, timestamp, timestamp) RETURNS TABLE (
  proposalid integer, totalinward integer, casetype varchar, bcpno varchar, proposaltype varchar, proposedproject varchar
, wardid integer, amount numeric, area numeric, challandate timestamp, verificationdate timestamp, tempno varchar
, locationname varchar) LANGUAGE sql STABLE AS $$
  SELECT bp.proposalid, 1, bp.casetype, bp.bcpno, bp.proposaltype, bp.proposedproject, bp.wardid, cb.amount, cb.area
       , tc.challandate, tc.verificationdate, bp.tempno, rl.locationname
  FROM dbo.bptmc_templatechallan tc
  JOIN dbo.bptmc_challanbudgetdetails cb ON cb.challanid = tc.challanid
  JOIN dbo.bppmc_templateproposals bp ON bp.proposalid = tc.proposalid
  LEFT JOIN dbo.record$location rl ON rl.locationid = bp.areacode
  WHERE cb.budgetid = $1 AND ($2 = -1 OR tc.challanstatus = $2)
    AND coalesce(tc.verificationdate, tc.challandate)::date BETWEEN $3::date AND $4::date $$;

-- The buildings of a proposal: their use (the first by name), floors of the tallest, greatest height, flats.
CREATE FUNCTION dbo.getblduse(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT min(d.buildinguse) FROM dbo.bptmc_buildinghead h
  JOIN dbo.bptmc_buildingdetails d ON d.buildingheadid = h.buildingheadid WHERE h.proposalid = $1 $$;

CREATE FUNCTION dbo.getnooffloorscount(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT max(d.nooffloors) FROM dbo.bptmc_buildinghead h
  JOIN dbo.bptmc_buildingdetails d ON d.buildingheadid = h.buildingheadid WHERE h.proposalid = $1 $$;

CREATE FUNCTION dbo.getnooffloors(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT dbo.getnooffloorscount($1)::varchar $$;

CREATE FUNCTION dbo.getmaxbuldheight(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT max(d.buildingheight) FROM dbo.bptmc_buildinghead h
  JOIN dbo.bptmc_buildingdetails d ON d.buildingheadid = h.buildingheadid WHERE h.proposalid = $1 $$;

CREATE FUNCTION dbo.getnoofflats(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT sum(d.noofflats)::integer FROM dbo.bptmc_buildinghead h
  JOIN dbo.bptmc_buildingdetails d ON d.buildingheadid = h.buildingheadid WHERE h.proposalid = $1 $$;

-- getParentBudgetName: the description of the given (parent) budget head.
CREATE FUNCTION dbo.getparentbudgetname(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT description FROM dbo.bptmc_budgetmaster WHERE id = $1 $$;

-- GetComplianceDate(msg, flow, post, outward): when the file, having left the post, first came back to it.
CREATE FUNCTION dbo.getcompliancedate(integer, integer, integer, timestamp) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT min(mf.inwarddate) FROM dbo.message_flow mf
  JOIN dbo.message_flow_target mt ON mt.msgid = mf.msgid AND mt.flowid = mf.flowid
  WHERE mf.msgid = $1 AND mf.flowid > $2 AND mt.targetpostid = $3 AND mf.inwarddate >= $4 $$;

-- GetReturnedDate(msg, flow): when the file, after this flow, was sent back to a post that had held it before.
CREATE FUNCTION dbo.getreturneddate(integer, integer) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT min(mf.inwarddate) FROM dbo.message_flow mf
  JOIN dbo.message_flow_target mt ON mt.msgid = mf.msgid AND mt.flowid = mf.flowid
  WHERE mf.msgid = $1 AND mf.flowid > $2
    AND mt.targetpostid IN (SELECT t.targetpostid FROM dbo.message_flow_target t WHERE t.msgid = $1 AND t.flowid < $2) $$;

-- GetFilePosition(msg, flow, post, outward): who holds the file: the post itself while the flow is open
-- (no outward date, or the 1900 sentinel), else the post of the message's latest flow.
CREATE FUNCTION dbo.getfileposition(integer, integer, integer, timestamp) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT replace(min(p.name), '$', ' ') FROM dbo.person p
  WHERE p.postid = CASE WHEN $4 IS NULL OR extract(year FROM $4) = 1900 THEN $3
    ELSE (SELECT t.targetpostid FROM dbo.message_flow_target t WHERE t.msgid = $1 ORDER BY t.flowid DESC LIMIT 1) END $$;

-- GetShowcouseObjectionCount(msg, stage type): the stages of that type (3 objection, 2 show cause) of the
-- proposal whose document the message is.
CREATE FUNCTION dbo.getshowcouseobjectioncount(integer, integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(*)::integer FROM dbo.bp_proposalstages s
  JOIN dbo.bppmc_templateproposals bp ON bp.proposalid = s.proposalid WHERE bp.docid = $1 AND s.stagetype = $2 $$;

-- The days a file (doc) spent with the persons of one designation, one row a visit (flow), counted from the
-- later of the flow's inward date and the given start; an open visit (no outward date, or the 1900 sentinel)
-- runs to the approval date once the file is closed (state <> 1), else to today.
CREATE FUNCTION dbo.deskvisitdays(integer, integer, timestamp, integer, timestamp, timestamp)
RETURNS TABLE (flowid integer, days integer) LANGUAGE sql STABLE AS $$
  SELECT mf.flowid, greatest(0, CASE WHEN mf.outwarddate IS NULL OR extract(year FROM mf.outwarddate) = 1900
           THEN CASE WHEN $4 <> 1 AND $5 IS NOT NULL THEN $5 ELSE $3 END ELSE mf.outwarddate END::date
         - greatest(mf.inwarddate, $6)::date)
  FROM dbo.message_flow mf
  JOIN dbo.message_flow_target mt ON mt.msgid = mf.msgid AND mt.flowid = mf.flowid
  JOIN dbo.person p ON p.personid = mt.targetid
  WHERE mf.msgid = $1 AND p.designid = $2 $$;

-- CountDays(doc, designation, today, state, approval date): the total days; CountDaysString: the days of each
-- visit, joined with '+'. The PC and Arc (architect, designation 0) forms count from the hard copy's receipt.
CREATE FUNCTION dbo.countdays(integer, integer, timestamp, integer, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(days), 0)::integer FROM dbo.deskvisitdays($1, $2, $3, $4, $5, NULL) $$;

CREATE FUNCTION dbo.countdaysstring(integer, integer, timestamp, integer, timestamp) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT coalesce(string_agg(days::varchar, '+' ORDER BY flowid), '0') FROM dbo.deskvisitdays($1, $2, $3, $4, $5, NULL) $$;

CREATE FUNCTION dbo.countdayspc(integer, integer, timestamp, integer, timestamp, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(days), 0)::integer FROM dbo.deskvisitdays($1, $2, $3, $4, $5, $6) $$;

CREATE FUNCTION dbo.countdayspcstring(integer, integer, timestamp, integer, timestamp, timestamp) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT coalesce(string_agg(days::varchar, '+' ORDER BY flowid), '0') FROM dbo.deskvisitdays($1, $2, $3, $4, $5, $6) $$;

CREATE FUNCTION dbo.countdaysarc(integer, integer, timestamp, integer, timestamp, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT dbo.countdayspc($1, $2, $3, $4, $5, $6) $$;

CREATE FUNCTION dbo.countdaysarcstring(integer, integer, timestamp, integer, timestamp, timestamp) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT dbo.countdayspcstring($1, $2, $3, $4, $5, $6) $$;

-- GetOrderBy(post): the pendency column that the post's designation works on, longest first.
CREATE FUNCTION dbo.getorderby(varchar) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT CASE min(p.designid) WHEN 8 THEN 'PCTotalDays' WHEN 14 THEN 'FITotalDays' WHEN 10 THEN 'ATPTotalDays'
    WHEN 19 THEN 'JTPTotalDays' WHEN 9 THEN 'PMTotalDays' WHEN 24 THEN 'APTotalDays' WHEN 20 THEN 'DPBPTotalDays' END
    FROM dbo.person p WHERE p.postid::varchar = $1), 'GrandTotal') || ' DESC' $$;
