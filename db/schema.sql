-- The database of the permission system that the reports read, in its plainest working form for
-- PostgreSQL (schema dbo). Views whose definition the code does not show are plain tables of their columns.

-- Tables (one column a line, leading commas).
CREATE TABLE dbo.message (
  msgid integer
, msgclsid integer
, msgsubclsid integer
, msgtypid integer
, msgsubtypid integer
, statusreason varchar(500)
, state integer
, msgsrcid integer
, msgpriority integer
, lastmodified timestamp
, startdate timestamp
, msgcreatedt timestamp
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
, autodcrrunkey varchar(50)
, architecttypename varchar(200)
, ownerfname varchar(100)
, ownermname varchar(100)
, ownerlname varchar(100)
, applicantname varchar(200)
, owneraddrress varchar(500)
, proposalstatus integer
, parentproposalid integer
, approvaldate timestamp
, wardid integer
, sector integer
, pahfname varchar(100)
, pahmname varchar(100)
, pahlname varchar(100)
, casesubtype integer
, proposedproject varchar(50)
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
  flowid integer
, msgid integer
, targetid integer
, targetpostid integer
, responderactive integer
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
, sanctionstatus integer
);

CREATE TABLE dbo.b_mstbudgetheads (
  id integer
, description varchar(200)
, budgethead varchar(50)
);

CREATE TABLE dbo.b_proposalchallans (
  challanid integer
, proposalid integer
, challanno varchar(50)
, challandate timestamp
, area numeric
, paymentstatus integer
, challanstatus integer
, challantype varchar(50)
, depttype varchar(50)
, totalamountbyauthority numeric
, totalamountbysystem numeric
);

CREATE TABLE dbo.b_proposalchallanheads (
  challanid integer
, budgetid integer
, area numeric
, amountbyauthority numeric
);

CREATE TABLE dbo.b_proposalchallanreceipt (
  challanid integer
, paymentdate timestamp
, reconciledate timestamp
);

CREATE TABLE dbo.b_projectdetails (
  proposalid integer
, docid integer
, createdofficeid integer
, fileno varchar(50)
, tempno varchar(50)
, proposaldate timestamp
, casetype varchar(50)
, projecttype varchar(50)
);

CREATE TABLE dbo.bppmc_plintcertificate (
  plinthcertificateid integer
, proposalid integer
, pccno varchar(50)
, pccdate timestamp
, certificatetype integer
, applicationtype integer
, partno varchar(50)
, partdesc varchar(200)
);

CREATE TABLE dbo.b_sanctionplots (
  plotid integer
, proposalid integer
, ischeckby integer
, grossplotarea numeric
, netplotarea numeric
, consume_fsi numeric
, perm_fsi numeric
, perm_fsi_area numeric
, existing_fsi numeric
);

CREATE TABLE dbo.b_sanctionbuildings (
  buildingid integer
, plotid integer
, buildingheight numeric
);

CREATE TABLE dbo.b_sanctionbuildinguse (
  buildinguseid integer
, buildinguse varchar(100)
);

CREATE TABLE dbo.b_sanctionfloors (
  floorid integer
, buildingid integer
);

CREATE TABLE dbo.message$document (
  docid integer
);

CREATE TABLE dbo.message_flow_attachments (
  msgid integer
, attachedfilename varchar(200)
, attachedon timestamp
);

CREATE TABLE dbo.b_colony_plots (
  proposalid integer
, plotname varchar(100)
, plotarea numeric
);

CREATE TABLE dbo.bp_colony_plots (
  plotid varchar(50)
, plotname varchar(100)
);

CREATE TABLE dbo.bp_colonymaster (
  colonyid integer
, colonyname varchar(100)
);

CREATE TABLE dbo.bp_sanctiondetails (
  proposalid integer
, ccno varchar(50)
, ccdate timestamp
, lastsignedon timestamp
);

CREATE TABLE dbo.bp_proposal_annexurea1 (
  proposalid integer
, subdivisionlayoutdate timestamp
);

CREATE TABLE dbo.bppmc_prevsanctiondata (
  proposalid integer
, grossplotareamini numeric
, totalbuilduparea numeric
);

CREATE TABLE dbo.bp_proposal_statushistory (
  proposalid integer
, eventtype integer
, submissioncount integer
, processtype integer
, dwgsubstatus integer
, dwgremarks varchar(500)
, dwgscrutinydate timestamp
, rejectiondate timestamp
, rejectedby integer
);

CREATE TABLE dbo.b_firmdetails (
  firmid integer
, firmname varchar(200)
, firmtype varchar(50)
, address varchar(500)
, pincode varchar(10)
, mobileno varchar(20)
, emailid varchar(100)
, pancardno varchar(20)
, registrationno varchar(50)
, licenseno varchar(50)
, trustno varchar(50)
, tempno varchar(50)
, certificateno varchar(50)
, noofmember integer
, accountno varchar(50)
, bankname varchar(100)
, branchname varchar(100)
, firmstatus integer
, createdon timestamp
, modifiedon timestamp
, aadhaarcardno varchar(20)
, validupto timestamp
, qualification varchar(100)
, totalexperience numeric
, certificatedate timestamp
, contactno varchar(20)
);

CREATE TABLE dbo.templocation (
  zoneid integer
, zonename varchar(100)
, wardname varchar(100)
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

CREATE TABLE dbo.vw_zonewisebudgetamt (
  locationid integer
, locationname varchar(100)
, proposalstatus integer
, inwarddate timestamp
, approvaldate timestamp
, inward integer
, a numeric
);

CREATE TABLE dbo.vw_receivevsdispatched (
  locationname varchar(100)
, locationshortname varchar(20)
, docreceivedate timestamp
, approvaldate timestamp
, tweentyfourdays_receivedbo integer
, tweentyfourdays_receivedce integer
, tweentyfourdays_receivedcomm integer
, thirtydays_receivedbo integer
, thirtydays_receivedce integer
, thirtydays_receivedcomm integer
, sixtydays_receivedbo integer
, sixtydays_receivedce integer
, sixtydays_receivedcomm integer
, tweentyfourdays_dispatchedbo integer
, tweentyfourdays_dispatchedce integer
, tweentyfourdays_dispatchedcomm integer
, thirtydays_dispatchedbo integer
, thirtydays_dispatchedce integer
, thirtydays_dispatchedcomm integer
, sixtydays_dispatchedbo integer
, sixtydays_dispatchedce integer
, sixtydays_dispatchedcomm integer
);

CREATE TABLE dbo.vw_getsummarydetails (
  targetpostid integer
, name varchar(200)
, designationid integer
, casetype varchar(50)
, buildinguse varchar(100)
, projecttype varchar(50)
, docreceivedate timestamp
, totalreceived integer
, totalapproved integer
, totalrejected integer
, totalsentforward integer
, totalpending integer
, pendingdays integer
, disposedays integer
, approveddays integer
);

CREATE TABLE dbo.vwapprovebillarea (
  areacode integer
, locationname varchar(100)
, locationshortname varchar(20)
, casetype varchar(50)
, approvaldate timestamp
, totrec integer
, approved integer
, totalbuilduparea numeric
, existingfloorarea numeric
, proposedfloorarea numeric
, grossplotareamini numeric
, proposalfloorarea numeric
);

CREATE TABLE dbo.vwapprovebillareasubmitted (
  areacode integer
, locationname varchar(100)
, locationshortname varchar(20)
, casetype varchar(50)
, approvaldate timestamp
, billdate timestamp
, totrec integer
, approved integer
, totalbuilduparea numeric
, existingfloorarea numeric
, proposedfloorarea numeric
, grossplotareamini numeric
, proposalfloorarea numeric
);

CREATE TABLE dbo.vw_dcrcellpendancy (
  inwarddate timestamp
, totalinward integer
, totalinprocess integer
, totalirejected integer
, totalapproved integer
);

CREATE TABLE dbo.vw_mouzawisesummaryreport (
  personid integer
, locationid integer
, locationname varchar(100)
, docreceivedate timestamp
, totalinward integer
);

CREATE TABLE dbo.vw_dailycollection (
  bcpno varchar(50)
, challanno varchar(50)
, challandate timestamp
, totalchallanamount numeric
, inwarddate timestamp
, challanstatus integer
, paymentdate timestamp
, receiptno varchar(50)
, ownername varchar(200)
, challantype varchar(50)
, a numeric
, b numeric
, c numeric
, d numeric
, e numeric
, f numeric
, g numeric
, h numeric
, i numeric
, j numeric
, k numeric
, l numeric
, m numeric
, n numeric
, o numeric
, p numeric
, q numeric
);

CREATE TABLE dbo.vw_officerpendency (
  officername varchar(200)
, postid integer
, designationid integer
, designationname varchar(100)
, docreceivedate timestamp
, totalinward integer
, inprocess integer
, rejected integer
, approved integer
);

CREATE TABLE dbo.vw_reconcilreport (
  challandate timestamp
, paymentdate timestamp
, totalinward integer
, notpaid integer
, totalpaid integer
, totalreconcile integer
, totalpaidnotreconcile integer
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

-- GetProposalType, GetCaseType, GetProposedProject, getCaseSubType, GetProjectType: the proposal's column of that
-- name. Callers pass the ProposalId of a template proposal or of a project (B_ProjectDetails), as the column is kept.
CREATE FUNCTION dbo.getproposaltype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT proposaltype FROM dbo.bppmc_templateproposals WHERE proposalid = $1 $$;

CREATE FUNCTION dbo.getcasetype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT casetype FROM dbo.bppmc_templateproposals WHERE proposalid = $1),
                  (SELECT casetype FROM dbo.b_projectdetails WHERE proposalid = $1)) $$;

-- GetProposalStatus: the state of the proposal's document in words (the ORACLE branch of
-- GetCommonPandencyReport spells the same FileStatus out with this CASE on Msg.State).
CREATE FUNCTION dbo.getproposalstatus(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT CASE m.state WHEN 1 THEN 'In Process' WHEN 2 THEN 'Rejected' WHEN 4 THEN 'In Process' WHEN 3 THEN 'Approved'
    WHEN 5 THEN 'Draft Approval' WHEN 6 THEN 'Rejected' WHEN 8 THEN 'In Process' ELSE 'NA' END
  FROM dbo.message m
  WHERE m.msgid = coalesce((SELECT docid FROM dbo.bppmc_templateproposals WHERE proposalid = $1),
                           (SELECT docid FROM dbo.b_projectdetails WHERE proposalid = $1)) $$;

CREATE FUNCTION dbo.getproposedproject(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT proposedproject FROM dbo.bppmc_templateproposals WHERE proposalid = $1 $$;

CREATE FUNCTION dbo.getcasesubtype(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT casesubtype FROM dbo.bppmc_templateproposals WHERE proposalid = $1 $$;

CREATE FUNCTION dbo.getprojecttype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT projecttype FROM dbo.b_projectdetails WHERE proposalid = $1 $$;

-- getPropertyAddress: the plot and survey numbers of a template proposal that are filled in, and its area;
-- for a project, its colony plots and its office's location.
CREATE FUNCTION dbo.getpropertyaddress(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT coalesce(
    (SELECT concat_ws(', ', nullif(trim(p.plotno), ''), nullif(trim(p.ctsno), ''), nullif(trim(p.finalplotno), ''),
                      nullif(trim(p.hissano), ''), nullif(trim(p.gutno), ''), nullif(trim(p.tikano), ''), l.locationname)
     FROM dbo.bppmc_templateproposals p LEFT JOIN dbo.record$location l ON l.locationid = p.areacode
     WHERE p.proposalid = $1),
    (SELECT concat_ws(', ', (SELECT string_agg(c.plotname, ', ') FROM dbo.b_colony_plots c WHERE c.proposalid = $1), l.locationname)
     FROM dbo.b_projectdetails d LEFT JOIN dbo.record$location l ON l.locationid = d.createdofficeid
     WHERE d.proposalid = $1)) $$;

-- GetBuildingUse: the use named for a sanctioned building use, by its BuildingUseId.
CREATE FUNCTION dbo.getbuildinguse(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT buildinguse FROM dbo.b_sanctionbuildinguse WHERE buildinguseid = $1 $$;

-- getNoOfFloorsCount: the floors of the buildings on the proposal's sanctioned plots.
CREATE FUNCTION dbo.getnooffloorscount(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(*)::int FROM dbo.b_sanctionfloors f
  JOIN dbo.b_sanctionbuildings b ON b.buildingid = f.buildingid
  JOIN dbo.b_sanctionplots sp ON sp.plotid = b.plotid
  WHERE sp.proposalid = $1 $$;

-- getMaxBuldHeight (and its other spelling): the tallest building on the proposal's sanctioned plots.
CREATE FUNCTION dbo.getmaxbuldheight(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT max(b.buildingheight) FROM dbo.b_sanctionbuildings b
  JOIN dbo.b_sanctionplots sp ON sp.plotid = b.plotid
  WHERE sp.proposalid = $1 $$;

CREATE FUNCTION dbo.getmaxbuldingheight(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT dbo.getmaxbuldheight($1) $$;

-- GetFilePosition: where the file of a flow step is now. Not yet sent on (no outward date) it is with
-- that step's target post; else with the target of the message's latest later step.
CREATE FUNCTION dbo.getfileposition(integer, integer, integer, timestamp) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT d.designationname
  FROM dbo.person p JOIN dbo.designation d ON d.designationid = p.designid
  WHERE p.postid = CASE WHEN $4 IS NULL OR $4 = '1900-01-01' THEN $3
    ELSE (SELECT mt.targetpostid FROM dbo.message_flow_target mt WHERE mt.msgid = $1 AND mt.flowid > $2
          ORDER BY mt.flowid DESC LIMIT 1) END
  LIMIT 1 $$;

-- LastAttacthed: the name of the drawing last attached to the message.
CREATE FUNCTION dbo.lastattacthed(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT attachedfilename FROM dbo.message_flow_attachments
  WHERE msgid = $1 AND attachedfilename ILIKE '%.dwg'
  ORDER BY attachedon DESC LIMIT 1 $$;

-- Procedure USP_GetAllSacntionDetails(@frmDt, @ToDt): the sanctions (CC) given between the two dates
-- (either may be null: no bound), with their proposals.
CREATE FUNCTION dbo.usp_getallsacntiondetails(text, text)
RETURNS TABLE (proposalid integer, bcpno varchar, ccno varchar, ccdate timestamp, approvaldate timestamp)
LANGUAGE sql STABLE AS $$
  SELECT p.proposalid, p.bcpno, s.ccno, s.ccdate, p.approvaldate
  FROM dbo.bp_sanctiondetails s JOIN dbo.bppmc_templateproposals p ON p.proposalid = s.proposalid
  WHERE ($1 IS NULL OR s.ccdate >= $1::timestamp::date)
    AND ($2 IS NULL OR s.ccdate < $2::timestamp::date + 1)
  ORDER BY s.ccdate, p.proposalid $$;
