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
, currentdesignationid integer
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
, revno integer
, proposedproject varchar(50)
, architecttypename varchar(100)
, ownerfname varchar(100)
, ownermname varchar(100)
, ownerlname varchar(100)
, applicantname varchar(100)
, owneraddrress varchar(500)
, proposalstatus integer
, autodcrrunkey varchar(50)
, casesubtype integer
, wardid integer
, sector integer
, approvaldate timestamp
, developername varchar(100)
, isthisforselfuse integer
, licenseno varchar(50)
);

CREATE TABLE dbo.bppmc_templatesanctions (
  proposalid integer
, ccno varchar(50)
, ccdate timestamp
);

CREATE TABLE dbo.record$holiday (
  holidaydate timestamp
);

CREATE TABLE dbo.bppmc_templatechallan (
  proposalid integer
, challanid integer
, challanno varchar(50)
, challandate timestamp
, totalchallanamount numeric
, totalradarodacharges numeric
, challanstatus integer
, paymentdate timestamp
);

CREATE TABLE dbo.bppmc_challanbudgetdetail (
  challanid integer
, budgetid integer
, amount numeric
);

CREATE TABLE dbo.record$location (
  locationid integer
, locationname varchar(100)
, locationshortname varchar(20)
, locationtype integer
);

CREATE TABLE dbo.bptmc_templatechallan (
  challanid integer
, proposalid integer
, createdon timestamp
, lastmodified timestamp
, creatorclsid integer
, creatorid integer
, challanno varchar(50)
, challandate timestamp
, challantype integer
, totalchallanamount numeric
, paymentmode integer
, payorderno varchar(50)
, branchname varchar(100)
, bankname varchar(100)
, verificationdate timestamp
, challanstatus integer
, challanbudgetheadid integer
, totalamountbysystem numeric
, prevpaidamount numeric
, prevpaymentdate timestamp
, prevreceiptno varchar(50)
, fileno varchar(50)
, architectname varchar(100)
, ownername varchar(100)
, owneraddress varchar(500)
);

CREATE TABLE dbo.bptmc_challanbudgetdetails (
  challanid integer
, budgetid integer
);

CREATE TABLE dbo.bptmc_budgetmaster (
  id integer
);

CREATE TABLE dbo.bp_proposal_status (
  proposalid integer
, dwgstatus integer
, dwgsubstatus integer
, dwgremark varchar(500)
, docreceivedate timestamp
, docsubstatus integer
);

CREATE TABLE dbo.bptmc_reconcilchallan (
  proposalid integer
, receiptno varchar(50)
, reconciledate timestamp
, challanamount numeric
, paymentmode integer
);

CREATE TABLE dbo.message_flow_target (
  flowid integer
, msgid integer
, targetid integer
, sentdate timestamp
);

CREATE TABLE dbo.message$document (
  docid integer
, remarks varchar(500)
);

CREATE TABLE dbo.person (
  personid integer
, name varchar(100)
, designid integer
, postid integer
);

CREATE TABLE dbo.designation (
  designationid integer
, designationname varchar(100)
);

CREATE TABLE dbo.bp_proposal_annexurea1 (
  proposalid integer
, subdivisionlayoutdate timestamp
);

CREATE TABLE dbo.bppmc_prevsanctiondata (
  proposalid integer
, prevsanctionid integer
, grossplotareamini numeric
, totalbuilduparea numeric
);

CREATE TABLE dbo.bp_proposal_annexurea2 (
  proposalid integer
);

CREATE TABLE dbo.bppmc_sanctionbuildingflr (
  prevsanctionid integer
, unitid integer
, unitname varchar(100)
, unittype integer
, buildinguse varchar(100)
, buildingsubuse varchar(100)
, buildingheight numeric
, floorno integer
, slabarea numeric
, marginfrontside numeric
, marginrearside numeric
, marginside1 numeric
, marginside2 numeric
, proposed_floors integer
, existing_floors integer
);

CREATE TABLE dbo.bp_sanctiondetails (
  proposalid integer
, ccno varchar(50)
, ccdate timestamp
);

CREATE TABLE dbo.bp_colonymaster (
  colonyid integer
, colonyname varchar(100)
);

CREATE TABLE dbo.bp_colony_plots (
  plotid varchar(50)
, plotname varchar(100)
, builtuparea numeric
, rear numeric
, side1 numeric
, side2 numeric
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

CREATE TABLE dbo.vw_jnnurm (
  proposalid integer
, ccno varchar(50)
, sanctiondate timestamp
, approveddate timestamp
, proposaldate timestamp
, monthyear varchar(20)
, sanctionyearint integer
, bcpno varchar(50)
, casedept varchar(20)
, casetrack varchar(20)
, casetype varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, area integer
, ownername varchar(100)
, architectname varchar(100)
, surveyno varchar(50)
, plotno varchar(50)
, hissano varchar(50)
, ctsno varchar(50)
, finalplotno varchar(50)
, societyname varchar(100)
, colonyname varchar(100)
, plotname varchar(100)
, plotarea numeric
, biid integer
, biname varchar(100)
, aeid integer
, aename varchar(100)
, pincode1 varchar(10)
, pincode2 varchar(10)
, ward varchar(100)
, revno integer
, currentactive integer
, prevsanctionid integer
, autodcrkey varchar(50)
, noofsheet integer
, fsi numeric
, tenaments integer
, residentialarea numeric
, nonresidentialarea numeric
, profoffices integer
, offices integer
, shops integer
, units integer
, buildingheight numeric
, nobasement integer
);

CREATE TABLE dbo.vw_newjnnurm (
  proposalid integer
, ccno varchar(50)
, sanctiondate timestamp
, approveddate timestamp
, proposaldate timestamp
, monthyear varchar(20)
, sanctionyearint integer
, bcpno varchar(50)
, casedept varchar(20)
, casetrack varchar(20)
, casetype varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, area integer
, ownername varchar(100)
, architectname varchar(100)
, surveyno varchar(50)
, plotno varchar(50)
, hissano varchar(50)
, ctsno varchar(50)
, finalplotno varchar(50)
, societyname varchar(100)
, plotarea numeric
, biid integer
, biname varchar(100)
, aeid integer
, aename varchar(100)
, pincode1 varchar(10)
, pincode2 varchar(10)
, ward varchar(100)
, revno integer
, prevsanctionid integer
, autodcrkey varchar(50)
, noofsheet integer
, nooffloors integer
, fsi numeric
, buidingheight numeric
, buildcount integer
, noofflats integer
, noofbasement integer
);

CREATE TABLE dbo.vw_dcrcellstatus (
  inwarddate timestamp
, dwgnotattach integer
, convesionpending integer
, scrutinypending integer
, dwgnotinformat integer
);

CREATE TABLE dbo.vwzonewisepend (
  zoneid integer
, zonename varchar(100)
, zoneshname varchar(20)
, casetype integer
, proposaltype integer
, casesubtype integer
, wardid integer
, proposalstatus integer
, state integer
, inwarddate timestamp
, startdate timestamp
, reservationid integer
, totrecfiles integer
, totscrdonedcr integer
, totscrdnfordcr integer
, totfordcr integer
, totscrcantdndcr integer
, totdrnotattdcr integer
, totfailinrules integer
, totforsw integer
, totdocrecsw integer
, totdocnotrecsw integer
, totforbc integer
, totforbi integer
, documentverifiedpendingbi integer
, sitevisitpendingbi integer
, drawingverifiedpendingbi integer
, allverbi integer
, totforbo integer
, totforce integer
, totforcmt integer
, totalapproved integer
, totalrejected integer
);

CREATE TABLE dbo.vwarcwisepend (
  architectid integer
, architecttypename varchar(100)
, architecttype integer
, zoneid integer
, casetype integer
, proposaltype integer
, casesubtype integer
, wardid integer
, proposalstatus integer
, state integer
, inwarddate timestamp
, startdate timestamp
, reservationid integer
, totrecfiles integer
, totfor24hrs integer
, totfor30days integer
, totfor60days integer
, totfornotkn integer
, totscrdonedcr integer
, totscrdnfordcr integer
, totfordcr integer
, totscrcantdndcr integer
, totdrnotattdcr integer
, totfailinrules integer
, totforsw integer
, totdocrecsw integer
, totdocnotrecsw integer
, totfordm integer
, totdocrecdm integer
, totdocnotrecdm integer
, totforbc integer
, totforbi integer
, documentverifiedpendingbi integer
, sitevisitpendingbi integer
, drawingverifiedpendingbi integer
, dwgverified integer
, totforbo integer
, totforce integer
, totforee integer
, totforadcomm integer
, totforcomm integer
, totforcmt integer
, totalapproved integer
, totalrejected integer
);

CREATE TABLE dbo.vwsummauthority (
  zoneid integer
, zonename varchar(100)
, zoneshname varchar(20)
, msgsrcpostid integer
, casetype integer
, proposaltype integer
, casesubtype integer
, wardid integer
, proposalstatus integer
, state integer
, inwarddate timestamp
, startdate timestamp
, reservationid integer
, subdivisionlayoutdate timestamp
, docreceivedate timestamp
, totrecfiles integer
, totscrdonedcr integer
, totscrdnfordcr integer
, totfordcr integer
, totscrcantdndcr integer
, totdrnotattdcr integer
, totfailinrules integer
, totscrdnntsub integer
, totforsw integer
, totdocrecsw integer
, totdocnotrecsw integer
, totforbc integer
, totforbi integer
, documentverifiedpendingbi integer
, sitevisitpendingbi integer
, drawingverifiedpendingbi integer
, allverbi integer
, totforae integer
, totforbo integer
, totforce integer
, totforcmt integer
, totalapproved integer
, totalrejected integer
, totdocnotrecdm integer
, totdocrecdm integer
, totforbobefscr integer
, totforboaftscr integer
, totforee integer
, totforac integer
, totforcomm integer
, totinward integer
, totje integer
, totde integer
, tottp integer
, totadtp integer
, totcomm integer
);

CREATE TABLE dbo.vwpendingimclevel1 (
  zoneid integer
, zonename varchar(100)
, zoneshortname varchar(20)
, casetype integer
, proposaltype integer
, casesubtype integer
, wardid integer
, preformatted integer
, dwgsubstatus integer
, proposalstatus integer
, state integer
, inwarddate timestamp
, totrec integer
, tot24hrs integer
, tot30days integer
, tot60days integer
, intimefor24hrs integer
, outtimefor24hrs integer
, outresubfor24hrs integer
, intimefor30days integer
, outtimefor30days integer
, outresubfor30days integer
, intimefor60days integer
, outtimefor60days integer
, outresubfor60days integer
, totouttimefor24hrs integer
, totouttimefor30days integer
, totouttimefor60days integer
);

CREATE TABLE dbo.vw_statusreportimc (
  areacode integer
, wardid integer
, casetype integer
, proposaltype integer
, casesubtype integer
, inwarddate timestamp
, totalinward integer
, dwgnotattach integer
, dwgverificationpending integer
, totaldocpending integer
, withofficer integer
, totalrejected integer
, totalapproved integer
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

-- getPropertyAddress: the proposal's plot numbers and the name of its area, joined by commas.
CREATE FUNCTION dbo.getpropertyaddress(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT concat_ws(', ', nullif(p.plotno, ''), nullif(p.ctsno, ''), nullif(p.finalplotno, ''), l.locationname)::varchar
  FROM dbo.bppmc_templateproposals p LEFT JOIN dbo.record$location l ON l.locationid = p.areacode
  WHERE p.proposalid = $1 LIMIT 1 $$;

-- getCaseType: the proposal's case type.
CREATE FUNCTION dbo.getcasetype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT casetype FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1 $$;

-- getProposalStatus: the name of the proposal's status (1 In Process, 2 Rejected, 3 Approved).
CREATE FUNCTION dbo.getproposalstatus(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT (CASE proposalstatus WHEN 1 THEN 'In Process' WHEN 2 THEN 'Rejected' WHEN 3 THEN 'Approved' END)::varchar
  FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1 $$;

-- getNoOfFloors: the number of floors above ground (floor number 0 and up) of the proposal's sanctioned buildings.
CREATE FUNCTION dbo.getnooffloors(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(DISTINCT (f.unitid, f.floorno))::int FROM dbo.bppmc_prevsanctiondata s
  JOIN dbo.bppmc_sanctionbuildingflr f ON f.prevsanctionid = s.prevsanctionid
  WHERE s.proposalid = $1 AND f.floorno >= 0 $$;

-- getBasment: 1 when a sanctioned building of the proposal has a floor below ground (a negative floor number), else 0.
CREATE FUNCTION dbo.getbasment(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN EXISTS (SELECT 1 FROM dbo.bppmc_prevsanctiondata s
    JOIN dbo.bppmc_sanctionbuildingflr f ON f.prevsanctionid = s.prevsanctionid
    WHERE s.proposalid = $1 AND f.floorno < 0) THEN 1 ELSE 0 END $$;

-- getMaxBuldHeight: the greatest building height among the proposal's sanctioned buildings.
CREATE FUNCTION dbo.getmaxbuldheight(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT max(f.buildingheight) FROM dbo.bppmc_prevsanctiondata s
  JOIN dbo.bppmc_sanctionbuildingflr f ON f.prevsanctionid = s.prevsanctionid
  WHERE s.proposalid = $1 $$;

-- getTotalSlabArea: the slab areas of all floors of one building (unit) added up.
CREATE FUNCTION dbo.gettotalslabarea(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT sum(slabarea) FROM dbo.bppmc_sanctionbuildingflr WHERE unitid = $1 $$;
