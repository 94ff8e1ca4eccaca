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
, proposalstatus integer
, casesubtype integer
, autodcrrunkey varchar(50)
, ownerfname varchar(100)
, ownermname varchar(100)
, ownerlname varchar(100)
, applicantname varchar(200)
, architecttypename varchar(200)
, approvaldate timestamp
, wardid integer
, proposedproject varchar(50)
, currentdesignationid integer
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
);

CREATE TABLE dbo.bp_proposal_annexurea1 (
  proposalid integer
, subdivisionlayoutdate timestamp
);

CREATE TABLE dbo.bp_proposal_annexurea2 (
  proposalid integer
, proposalfloorarea numeric
);

CREATE TABLE dbo.bp_colony_plots (
  plotid integer
, landuse integer
);

CREATE TABLE dbo.bp_misc (
  id integer
, parentid integer
);

CREATE TABLE dbo.bppmc_reconcilchallan (
  srno integer
, challanid integer
, proposalid integer
, challanno varchar(50)
, paymentmode varchar(50)
, draftchqno varchar(50)
, bankname varchar(100)
, branchname varchar(100)
, challanamount numeric
, paymentdate timestamp
, reconciledate timestamp
, depttype varchar(20)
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

CREATE TABLE dbo.vw_rptmonthwisesancation (
  monthyear varchar(20)
, sanctionyearint integer
, sanactioncase integer
, proposalid integer
, ccno varchar(50)
, sanctiondate timestamp
, bcpno varchar(50)
, casetype integer
, proposaldate timestamp
, approveddate timestamp
, area integer
, ownername varchar(200)
, architectname varchar(200)
, surveyno varchar(50)
, plotno varchar(50)
, hissano varchar(50)
, ctsno varchar(50)
, finalplotno varchar(50)
, societyname varchar(200)
, plotarea numeric
, biid integer
, biname varchar(100)
, aeid integer
, aename varchar(100)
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
, casedept varchar(20)
, proposedproject varchar(50)
, casetrack varchar(20)
, proposaltype varchar(50)
, wardid integer
, zoneid integer
, casesubtype integer
, colonyid integer
, builduparea numeric
, carpetarea numeric
);

CREATE TABLE dbo.vw_printcell (
  proposalid integer
, ccno varchar(50)
, sanctiondate timestamp
, bcpno varchar(50)
, casetype integer
, proposaldate timestamp
, approveddate timestamp
, area integer
, ownername varchar(200)
, architectname varchar(200)
, surveyno varchar(50)
, plotno varchar(50)
, hissano varchar(50)
, ctsno varchar(50)
, finalplotno varchar(50)
, societyname varchar(200)
, plotarea numeric
, biid integer
, biname varchar(100)
, aeid integer
, aename varchar(100)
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
, casedept varchar(20)
, proposedproject varchar(50)
, casetrack varchar(20)
, proposaltype varchar(50)
);

CREATE TABLE dbo.vw_challanreport (
  area integer
, bcpno varchar(50)
, casedept varchar(20)
, proposedproject varchar(50)
, casetrack varchar(20)
, casetype varchar(50)
, proposaltype varchar(50)
, wardid integer
, biid integer
, aeid integer
, paymentstatusint integer
, plotarea numeric
, challanamount numeric
, radarodaamount numeric
, approveddate timestamp
, inwarddate timestamp
, sanctiondate timestamp
, challandate timestamp
, paymentdate timestamp
);

CREATE TABLE dbo.vw_summeryreport (
  totalinward integer
, totalnotapproved integer
, totalsendtolpa integer
, totalapproved integer
, totalinprocess integer
, totalsanctioned integer
, totalnotinformat integer
, totalonhold integer
, inwarddate timestamp
, msgsubtypid integer
, casetrack varchar(20)
, plotarea numeric
, casesubtype integer
, wardid integer
, casedept varchar(20)
, proposedproject varchar(50)
);

CREATE TABLE dbo.vw_revenuereport (
  monthyear varchar(20)
, monthyearint integer
, casedept varchar(20)
, proposedproject varchar(50)
, plotarea numeric
, casetrack varchar(20)
, casetype varchar(50)
, areacode integer
, proposaltype varchar(50)
, approvaldate timestamp
, inwarddate timestamp
, ccdate timestamp
, ccno varchar(50)
, challandate timestamp
, paymentdate timestamp
, certifyfees numeric
, compoundfees numeric
, controlcabin numeric
, premium numeric
, coveragepremium numeric
, deposit numeric
, developementint numeric
, fire numeric
, itpremium numeric
, licensedengineer numeric
, malmasala numeric
, pmccharges numeric
, renewalfees numeric
, tadjodfees numeric
, tenamentpremium numeric
, towerpremium numeric
, zonecertificatefees numeric
, zoneconversion numeric
, securitydeposit numeric
, sparepremium numeric
, structualengineer numeric
, terracepremium numeric
, rightinfofee numeric
, other numeric
, challanlatefee numeric
, basementstore numeric
, internalroad numeric
, landdevelopment numeric
, columnexcavation numeric
, basementlowlevelpermanant numeric
, mrtpfee numeric
, conversioncharges numeric
, zonedemarcationfees numeric
, dpsiteplan numeric
, tdrutilization numeric
, bformfee numeric
, tpsiteplan numeric
, planningunit numeric
, dpplanset numeric
, dpreport numeric
, listofreservation numeric
, tdrscrutiny numeric
, dcrule numeric
, clubhouse numeric
, gunthewariscrutinyfee numeric
, gunthewarilanddevelopment numeric
, gunthewaribuildingdevelopment numeric
, gunthewaricompoundfee numeric
, gunthewariscrutinyfeeg numeric
, gunthewarilanddevelopmentg numeric
, gunthewaribuildingdevelopmentg numeric
, gunthewaricompoundfeeg numeric
, tdrinfrastructuralcharges numeric
, tdrinfrastructuralchargesg numeric
, waterlinedvpcharges numeric
, waterlinedvpchargesg numeric
, bettermentchargesg numeric
, bettermentcharges numeric
, premiumforaddtnlfsieducational numeric
, premiumforaddtnlfsimedical numeric
, premiumforaddtnlfsistarhotel numeric
, premiumforaddtnlfsieducationalg numeric
, premiumforaddtnlfsimedicalg numeric
, premiumforaddtnlfsistarhotelg numeric
, digitalsignaturefee numeric
, upakarg numeric
, upakar numeric
, scrutinyamount numeric
, developmentcharges numeric
, balconycharges numeric
, staircasecharges numeric
, passagecharges numeric
, hardshipcharges numeric
, liftmachineroomcharges numeric
, radarodachrges numeric
, basementchrges numeric
, challanamount numeric
, totalradarodacharges numeric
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
