-- The database of the permission system that the reports read, in its plainest working form for
-- PostgreSQL (schema dbo). Views whose definition the code does not show are plain tables of their columns.

-- Functions may call functions defined further down.
SET check_function_bodies = off;

-- Tables (one column a line, leading commas).
CREATE TABLE dbo.message (
  msgid integer
, msgclsid integer
, msgsubclsid integer
, msgtypid integer
, msgsubtypid integer
, statusreason varchar(500)
, msgcreatedt timestamp
, currentdesignationid integer
, state integer
, startdate timestamp
, billno integer
, transactionarea numeric
, billdate timestamp
, billstatus integer
, statechngebypostid integer
, lastmodified timestamp
, statusdate timestamp
, msgsrcid integer
, msgpriority integer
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
, targetdesignationid integer
, outwarddate timestamp
, msgflowsrcid integer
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
, sector integer
, architectid integer
, reservationid integer
, revno integer
, parentproposalid integer
, owneraddrress varchar(500)
, developername varchar(100)
, isthisforselfuse integer
, licenseno varchar(50)
, pahlname varchar(100)
, applicantaddress varchar(200)
, totalfsi numeric
, title varchar(200)
, architecttype integer
, ownerpeth varchar(100)
, pahfname varchar(100)
, pahmname varchar(100)
, pahaddress varchar(500)
, pahpeth varchar(100)
, proposalremarks varchar(500)
, biaecheck integer
, proposalothertype integer
, printingflag integer
, currentstageid integer
, propuniqueid varchar(50)
, foldername varchar(200)
, pincode1 varchar(10)
, pincode2 varchar(10)
);

CREATE TABLE dbo.bppmc_templatesanctions (
  proposalid integer
, ccno varchar(50)
, tenaments integer
, ccdate timestamp
, residentialarea numeric
, nonresidentialarea numeric
, profoffices integer
, offices integer
, shops integer
, units integer
);

CREATE TABLE dbo.record$holiday (
  holidaydate timestamp
);

CREATE TABLE dbo.orgperson__info (
  id integer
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

CREATE TABLE dbo.message_flow_target (
  msgid integer
, flowid integer
, targetid integer
, targetpostid integer
, sentdate timestamp
, responderactive integer
);

CREATE TABLE dbo.message$document (
  docid integer
, remarks varchar(500)
, ischeckedout integer
);

CREATE TABLE dbo.person (
  personid integer
, name varchar(100)
, postid integer
, designid integer
, deptid integer
, email varchar(100)
, mobile varchar(20)
, personsubclsid integer
, address varchar(500)
, registrationno varchar(50)
, pannumber varchar(50)
);

CREATE TABLE dbo.exp_servicedetails (
  expid integer
, relievingdate timestamp
);

CREATE TABLE dbo.designation (
  designationid integer
, designationname varchar(100)
);

CREATE TABLE dbo.record$location (
  locationid integer
, locationname varchar(100)
, locationshortname varchar(20)
, locationtype integer
, parentlocationid integer
);

CREATE TABLE dbo.b_mstbudgetheads (
  id integer
, parentid integer
, description varchar(200)
, sortid integer
, budgethead varchar(50)
);

CREATE TABLE dbo.b_proposalchallans (
  challanid integer
, proposalid integer
, challanno varchar(50)
, challandate timestamp
, challantype integer
, totalamountbysystem numeric
, totalamountbyauthority numeric
, challanstatus integer
, paymentstatus integer
, paymentmode varchar(20)
, area numeric
, depttype varchar(50)
, approveddate timestamp
, sanctiondate timestamp
);

CREATE TABLE dbo.b_proposalchallanheads (
  challanid integer
, budgetid integer
, amountbysystem numeric
, amountbyauthority numeric
, area numeric
);

CREATE TABLE dbo.b_proposalchallanreceipt (
  challanid integer
, paymentdate timestamp
, reconciledate timestamp
);

CREATE TABLE dbo.mst_proposalmaster (
  id integer
, enumtype integer
, enumid integer
, name varchar(100)
);

CREATE TABLE dbo.ellano_templateproposals (
  proposalid integer
, bcpno varchar(50)
, areacode integer
, architectid integer
, inwarddate timestamp
);

CREATE TABLE dbo.bppmc_plintcertificate (
  proposalid integer
, pccno varchar(50)
, pccdate timestamp
, certificatetype integer
, applicationtype integer
, partno varchar(20)
, partdesc varchar(200)
, plintharea numeric
, plinthcertificateid integer
);

CREATE TABLE dbo.bp_proposal_annexurea1 (
  proposalid integer
, subdivisionlayoutdate timestamp
, fststreetexitingwidth numeric
, plotactualarea numeric
, plotzone numeric
, howmanytrees numeric
, fststreetpescribedwidth numeric
, existingwidthstreet numeric
);

CREATE TABLE dbo.bp_proposal_status (
  proposalid integer
, dwgsubstatus integer
, dwgremark varchar(500)
, remark varchar(500)
, docreceivedate timestamp
, isplotverified integer
, docsubstatus integer
, sitesubstatus integer
, dwgstatus integer
, docstatus integer
, sanctionstatus integer
);

CREATE TABLE dbo.b_colony_plots (
  proposalid integer
, plotarea numeric
, plotname varchar(100)
, iscornerplot integer
);

CREATE TABLE dbo.b_project_annexurea1 (
  proposalid integer
);

CREATE TABLE dbo.b_sanctionplots (
  proposalid integer
, plotid integer
, plotsubuse integer
, grossplotarea numeric
, netplotarea numeric
, ischeckby integer
, plotno varchar(50)
, plotuse varchar(100)
, netplotarea_plus_addition numeric
, average_plotwidth numeric
, average_plotdepth numeric
, internal_roadarea numeric
, excess_coverage numeric
, excess_tenement numeric
, clubhouse_area numeric
, slum_tdrarea numeric
, amenity_tdrarea numeric
, amenity_area numeric
, openspace_area numeric
, existing_structurearea numeric
, surrendered_area numeric
, temporaryconstarea numeric
, extrafsi numeric
, additionalfsi numeric
, substructure_no integer
, substructure_area numeric
, podium numeric
, indunit_no integer
, readyrecknorrate numeric
, isthereanybasement integer
, radarodacolumn numeric
, radarodabasement numeric
, balanceplotarea numeric
, excess_balacony numeric
, totalcoverage numeric
, scrutinydate timestamp
, consume_fsi numeric
, perm_fsi numeric
, perm_fsi_area numeric
, existing_fsi numeric
);

CREATE TABLE dbo.b_sanctionbuildings (
  plotid integer
, buildingid integer
, name varchar(100)
, frontmargin numeric
, rearmargin numeric
, side1margin numeric
, side2margin numeric
, buildingheight numeric
, resi_fsi numeric
, comm_fsi numeric
, ind_fsi numeric
, prof_off numeric
, special_fsi numeric
);

CREATE TABLE dbo.b_sanctionbuildinguse (
  buildingid integer
, buildinguseid integer
, buildinguse varchar(100)
, buildingsubuse varchar(100)
, fsi numeric
);

CREATE TABLE dbo.b_sanctionfloors (
  buildinguseid integer
, buildingid integer
, floorid integer
, floorname varchar(50)
, slabarea numeric
, noofunits integer
);

CREATE TABLE dbo.b_siteinformation (
  proposalid integer
, field2 varchar(100)
, field3 varchar(100)
, field6 varchar(100)
);

CREATE TABLE dbo.bptmc_reconcilchallan (
  proposalid integer
, receiptno varchar(50)
, reconciledate timestamp
, challanamount numeric
, paymentmode integer
, challanid integer
, payorderno varchar(50)
, bankname varchar(100)
);

CREATE TABLE dbo.b_projectdetails (
  proposalid integer
, docid integer
, title varchar(200)
, revisionno integer
, fileno varchar(50)
, tempno varchar(50)
, proposaldate timestamp
, inwarddate timestamp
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
, locationid integer
, parentproposalid integer
);

CREATE TABLE dbo.bp_proposal_annexurea2 (
  proposalid integer
, proposalfloorarea numeric
, depthofinnerchowk numeric
, totalnooftenements integer
, heightofbuilding numeric
);

CREATE TABLE dbo.bp_proposal_annexureb (
  proposalid integer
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
, description varchar(200)
, parentid integer
, budgetcode integer
, budgethead varchar(50)
, type varchar(10)
);

CREATE TABLE dbo.bptmc_plotdetails (
  proposalid integer
, actionid integer
, roadwidth numeric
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

CREATE TABLE dbo.bptmc_templatechallan (
  challanid integer
, proposalid integer
, challanstatus integer
, challantype integer
, paymentmode integer
, verificationdate timestamp
, createdon timestamp
, lastmodified timestamp
, creatorclsid integer
, creatorid integer
, challanno varchar(50)
, challandate timestamp
, totalchallanamount numeric
, payorderno varchar(50)
, branchname varchar(100)
, bankname varchar(100)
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

CREATE TABLE dbo.message_flow_attachments (
  msgid integer
, attachedon timestamp
, attachedfilename varchar(200)
);

CREATE TABLE dbo.bp_sanctiondetails (
  proposalid integer
, ccno varchar(50)
, ccdate timestamp
, lastsignedon timestamp
, cc_pemit_flag integer
, plintharea numeric
, totalresi_nonresi numeric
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

CREATE TABLE dbo.message_flowgroupduration (
  messageid integer
, duration_days numeric
);

CREATE TABLE dbo.mst_post (
  id integer
, postname varchar(100)
, sequenceno integer
, orderreferance integer
, designationid integer
, status integer
);

CREATE TABLE dbo.templocation (
  zoneid integer
, wardid integer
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

CREATE TABLE dbo.bp_colony_plots (
  plotid varchar(50)
, landuse integer
, colonyid integer
, plotname varchar(100)
, floorarearatio numeric
, far numeric
, builtuparea numeric
, rear numeric
, side1 numeric
, side2 numeric
, groundcoverage numeric
, heightofbuildings numeric
, areaofroad numeric
, groundarea numeric
, amenityarea numeric
, meansofaccess numeric
, netplotarea numeric
, existingbuiltuparea numeric
, plottype integer
, landsubuse integer
, verifiedflag integer
, istypedesignplot integer
, isadditionalparkingcheckreq integer
);

CREATE TABLE dbo.bp_colonymaster (
  colonyid integer
, colonyname varchar(100)
);

CREATE TABLE dbo.bppmc_prevsanctiondata (
  prevsanctionid integer
, proposalid integer
, totalbuilduparea numeric
, proposedfloorarea numeric
, lastmodified timestamp
, grossplotareamini numeric
, existingfloorarea numeric
, residentailfsiarea numeric
, commercialfsiarea numeric
, industrialfsiarea numeric
, consumedfsi numeric
, openparking numeric
, zonename varchar(100)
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

CREATE TABLE dbo.bppmc_sanctionbuildingflr (
  prevsanctionid integer
, totalslab numeric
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

CREATE TABLE dbo.bp_misc (
  id integer
, parentid integer
, description varchar(200)
, type integer
, code integer
);

CREATE TABLE dbo.mst_postarea (
  locationid integer
, postid integer
);

CREATE TABLE dbo.bptmc_buildinghead (
  buildingheadid integer
, proposalid integer
, areazone varchar(50)
);

CREATE TABLE dbo.bptmc_buildingdetails (
  buildingheadid integer
, buildinguse varchar(50)
, buildingsubuse integer
, buildingheight numeric
, nooffloors integer
, noofflats integer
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

CREATE TABLE dbo.vw_areawisesummaryocc (LIKE dbo.vw_areawisesummarypcc);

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

CREATE TABLE dbo.vw_pivotrevenuereport (
  challanid integer
, bcpno varchar(50)
, fileno varchar(50)
, challanno varchar(50)
, challandate timestamp
, challantype integer
, proposaltype varchar(50)
, inwarddate timestamp
, proposaldate timestamp
, totalamountbysystem numeric
, paymentstatus integer
, paymentdate timestamp
, "scrutiny fee" numeric
, "development charges" numeric
, totalchallanamount numeric
, challanstatus integer
, receiptno varchar(50)
, ownername varchar(200)
, areacode integer
, scrutinyfees numeric
, sanctionfees numeric
);

CREATE TABLE dbo.vw_pivotrevenuereportwithparent (LIKE dbo.vw_pivotrevenuereport);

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

CREATE TABLE dbo.vw_areapendency (
  areacode integer
, targetpostid integer
, casetype varchar(50)
, inwarddate timestamp
, totalinward integer
, dcrcellpending integer
, inprocess integer
, planapprove integer
, approved integer
, rejectedbybi integer
, rejectedbydcrcell integer
);

CREATE TABLE dbo.vw_areapendencypcc (
  areacode integer
, targetpostid integer
, casetype varchar(50)
, inwarddate timestamp
, totalinward integer
, inprocess integer
, rejected integer
, approved integer
);

CREATE TABLE dbo.vw_areapendencyocc (LIKE dbo.vw_areapendencypcc);

CREATE TABLE dbo.vw_challanrevenuereport (
  monthyear varchar(20)
, monthyearint integer
, ri23 numeric
, ri23a numeric
, ri23b numeric
, ri23c numeric
, architectid integer
, casedept varchar(20)
, casetrack varchar(20)
, casetype varchar(50)
, proposaltype varchar(50)
, proposedproject varchar(50)
, challantype integer
, areacode integer
, plotarea numeric
, approvaldate timestamp
, inwarddate timestamp
, ccdate timestamp
, ccno varchar(50)
, challandate timestamp
, paymentdate timestamp
);

CREATE TABLE dbo.vw_architectwisesummaryreport (
  proposalid integer
, bcpno varchar(50)
, inwarddate timestamp
, locationname varchar(100)
, applicantname varchar(200)
, architectid integer
, architectname varchar(100)
, architecttype integer
, proposalstatus integer
, wardid integer
, areacode integer
, proposaltype varchar(50)
, casetype varchar(50)
, plotno varchar(50)
, finalplotno varchar(50)
, hissano varchar(50)
, ctsno varchar(50)
, tikano varchar(50)
, gutno varchar(50)
, deid integer
, dename varchar(100)
, eeid integer
, eename varchar(100)
);

CREATE TABLE dbo.vw_architectwisesummary (
  architectid integer
, architectname varchar(100)
, registrationno varchar(50)
, relievingdate timestamp
, personclsid integer
, personsubclsid integer
, totalinbox integer
, totalpending integer
, totalscrutinized integer
, totaldwgverified integer
, totaldwgnotinformat integer
, totaldwgrejected integer
, totalinprocess integer
, totalrejected integer
, totalplanapproved integer
, totalapproved integer
, inwarddate timestamp
);

CREATE TABLE dbo.vw_pendingproposals (
  areacode integer
, locationname varchar(100)
, wardid integer
, locatedat integer
, inwarddate timestamp
, builtuparea numeric
, areabelow2000 integer
, areaabove2000 integer
, clerkid integer
, msid integer
, jeid integer
, aeid integer
, deid integer
, dycpid integer
, dyceid integer
, atpoid integer
, dycoid integer
, ceid integer
, coid integer
, clerk integer
, ms integer
, je integer
, ae integer
, aeje integer
, de integer
, dcrcell integer
, dycp integer
, dyce integer
, atpo integer
, tpo integer
, dyco integer
, ac integer
, ce integer
, co integer
, comm integer
, division varchar(100)
, ward varchar(100)
, inwardclerk integer
, munisurveyor integer
, atp integer
, adtp integer
, dmc integer
, proposaltype varchar(50)
, casetype integer
, plotarea numeric
);

CREATE TABLE dbo.viewinwardcaseimc (
  proposalid integer
, bcpno varchar(50)
, inwarddate varchar(10)
, areaname varchar(100)
, ownername varchar(200)
, architecttypename varchar(100)
, propaddr varchar(500)
, zone integer
, ward integer
, casetype varchar(50)
, casetypeid integer
, proposaltype integer
, plotarea numeric
, proposalstatus integer
, status varchar(50)
, sanctiontype integer
);

CREATE TABLE dbo.vw_senioritylist (
  proposalid integer
, docid integer
, flowid integer
, targetid integer
, msgsubtypid integer
, wardid integer
, areacode integer
, sector integer
, postid integer
, designationid integer
, designationname varchar(100)
, officername varchar(100)
, bcpno varchar(50)
, tempno varchar(50)
, autodcrrunkey varchar(50)
, casetrack varchar(20)
, casetype varchar(50)
, proposaltype integer
, proposedproject varchar(50)
, proposalstatus integer
, statusreason integer
, ownerfname varchar(100)
, owneraddrress varchar(500)
, ownerpeth integer
, pahmname varchar(100)
, pahlname varchar(100)
, pahpeth varchar(100)
, pahaddress varchar(500)
, architecttypename varchar(100)
, plotno varchar(50)
, finalplotno varchar(50)
, hissano varchar(50)
, ctsno varchar(50)
, tikano varchar(50)
, gutno varchar(50)
, plintharea numeric
, plotarea numeric
, inwarddate timestamp
, msgcreatedt timestamp
, subdivisionlayoutdate timestamp
, approvaldate timestamp
, sentdate timestamp
, remarks varchar(500)
, fileno varchar(50)
, docreceivedate timestamp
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

CREATE TABLE dbo.vw_completingfilesreport (
  personid integer
, name varchar(100)
, designationid integer
, designationname varchar(100)
, areacode integer
, locationname varchar(100)
, msgsubtypid integer
, plotarea numeric
, inwarddate timestamp
, totalinward integer
, totalinprocess integer
, totalrejected integer
, totalscrutinized integer
, totscrutinypending integer
, totaldwgverified integer
, totalfaild integer
, docnotreceive integer
, totalapproved integer
, totalnotinformat integer
, totalonhold integer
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

CREATE TABLE dbo.vw_filestatus (
  totalinward integer
, dwgscrutinypending integer
, documentpending integer
, documentverifiedpending integer
, sitevisitpending integer
, drawingverifiedpending integer
, areacode integer
, wardid integer
, casetype integer
, proposaltype integer
, casesubtype integer
, inwarddate timestamp
);

CREATE TABLE dbo.vw_dcrcell (
  totalinward integer
, dwgnotattach integer
, convesionpending integer
, scrutinypending integer
, dwgnotinformat integer
, scrutinydone integer
, dwgverified integer
, failedinrules integer
, verifiedbyofficer integer
, scrutinynotdone integer
, printingdone integer
, conversionnotdone integer
, printingverify integer
, areacode integer
, wardid integer
, preformat integer
, dwgsubstatus integer
, casetype integer
, proposaltype integer
, casesubtype integer
, reservationid integer
, startdate timestamp
, inwarddate timestamp
);

CREATE TABLE dbo.vwsancsummbeforeautorej (
  totrec integer
, passinrules integer
, sancareapassinrules numeric
, builtareapassinrules numeric
, plotareapassinrules numeric
, failedinrules integer
, sancareafailedinrules numeric
, builtareafailedinrules numeric
, plotareafailedinrules numeric
, scrdnnotverbyoff integer
, sancareascrdnnotverbyoff numeric
, builtareascrdnnotverbyoff numeric
, plotareascrdnnotverbyoff numeric
, scrpending integer
, sancareascrpending numeric
, builtareascrpending numeric
, plotareascrpending numeric
, scrupendingintime integer
, scrupendingovertime integer
, scrntdn integer
, sancareascrntdn numeric
, builtareascrntdn numeric
, plotareascrntdn numeric
, rejected integer
, sancarearejected numeric
, builtarearejected numeric
, plotarearejected numeric
, approved integer
, sancareaapproved numeric
, builtareaapproved numeric
, plotareaapproved numeric
, casesubtype integer
, areacode integer
, inwarddate timestamp
, subdivisionlayoutdate timestamp
, docreceivedate timestamp
);

CREATE TABLE dbo.vwsancsummafterautorej (LIKE dbo.vwsancsummbeforeautorej);

CREATE TABLE dbo.vwareapassinrules (
  totrec integer
, passinrules integer
, sancareapassinrules numeric
, builtareapassinrules numeric
, plotareapassinrules numeric
, totalslabpassinrule numeric
, casesubtype integer
, areacode integer
, inwarddate timestamp
);

CREATE TABLE dbo.vwareaapproved (
  totrec integer
, approved integer
, sancareaapproved numeric
, builtareaapproved numeric
, plotareaapproved numeric
, totalslab numeric
, casesubtype integer
, areacode integer
, inwarddate timestamp
, approvaldate timestamp
);

CREATE TABLE dbo.vwareabupassinrules (LIKE dbo.vwareapassinrules);

CREATE TABLE dbo.vwareabuapproved (LIKE dbo.vwareaapproved);

CREATE TABLE dbo.vwsummaryforauthority (
  zoneid integer
, zonename varchar(100)
, zoneshortname varchar(20)
, totrec integer
, tot24hrs integer
, tot30days integer
, tot60days integer
, overfor24hrs integer
, overfor30days integer
, overfor60days integer
, warnfor24hrs integer
, warnfor30days integer
, warnfor60days integer
, intimefor24hrs integer
, intimefor30days integer
, intimefor60days integer
, casetype integer
, proposaltype integer
, casesubtype integer
, wardid integer
, preformatted integer
, dwgsubstatus integer
, proposalstatus integer
, state integer
, inwarddate timestamp
, startdate timestamp
);

CREATE TABLE dbo.vw_gensummaryreport (
  inwardyearint integer
, monthyear varchar(20)
, totalinward integer
, totalsanctioned integer
, totalinprocess integer
, totalapproved integer
, totalnotapproved integer
, totccgen integer
, totplinthgen integer
, totcompcerti integer
, totchallan integer
, currentdesignationid integer
, fromdate timestamp
, todate timestamp
, inwarddate timestamp
, proposalid integer
, ward varchar(100)
, timespend integer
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

CREATE TABLE dbo.vw_resubmissionreport (LIKE dbo.vw_weeklyreport);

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

CREATE TABLE dbo.vwapplicationstatus (
  monthyear varchar(20)
, totinward integer
, below2000 integer
, above2000 integer
, ccgen integer
, plinthcerti integer
, compcerti integer
, totchallan integer
, idate timestamp
, inwarddate timestamp
);

CREATE TABLE dbo.vw_dayscount (
  totalinward integer
, totinprocess integer
, totalin10days integer
, totaln15days integer
, totaln30days integer
, totaln45days integer
, totaln60days integer
, totalnabove60days integer
, docid integer
, wardid integer
, inwarddate timestamp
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

CREATE TABLE dbo.vw_rptmonthwisesancation (
  monthyear varchar(20)
, sanctionyearint integer
, sanactioncase integer
, LIKE dbo.vw_printcell
, wardid integer
, zoneid integer
, casesubtype integer
, colonyid integer
, builduparea numeric
, carpetarea numeric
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
, challanno varchar(50)
, receiptno varchar(50)
, reconciledate timestamp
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
, paidamount numeric
, challanstatus integer
, verificationdate timestamp
, sector integer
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
, areacode integer
, totalfaild integer
, totaldocreceive integer
, totalrejected integer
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

CREATE TABLE dbo.vw_filesummeryreport (
  wardid integer
, areacode integer
, subdivisionlayoutdate timestamp
, totalinward integer
, totalnotapproved integer
, totalapproved integer
, totaldocreceive integer
);

-- vw_RevenueReport is read in two shapes: by head names (Reports.7.vb) and by head ids (clsReports.vb).
-- It is a view of the rows of revenuereport until clsReports.CreateViewForRevenue_ZALVERO replaces it.
CREATE TABLE dbo.revenuereport (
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
, challanid integer
, sector integer
, wardid integer
, gutno varchar(50)
, id1 numeric
, id2 numeric
, id3 numeric
, id4 numeric
, id5 numeric
, id6 numeric
, id7 numeric
, id8 numeric
, id9 numeric
, id10 numeric
, id11 numeric
, id12 numeric
, id13 numeric
, id14 numeric
, id15 numeric
, id16 numeric
, id17 numeric
, id18 numeric
, id19 numeric
, id20 numeric
, id21 numeric
, id22 numeric
, id23 numeric
, id24 numeric
, id25 numeric
, id26 numeric
, id27 numeric
, id28 numeric
, id29 numeric
, id30 numeric
, id31 numeric
, id32 numeric
, id33 numeric
, id34 numeric
, id35 numeric
, id36 numeric
, id37 numeric
, id38 numeric
, id39 numeric
, id40 numeric
, id41 numeric
, id42 numeric
, id43 numeric
, id44 numeric
, id45 numeric
, id46 numeric
, id47 numeric
, id48 numeric
, id49 numeric
, id50 numeric
, id51 numeric
, id52 numeric
, id53 numeric
, id54 numeric
, id55 numeric
, id56 numeric
, id57 numeric
, id58 numeric
, id59 numeric
, id60 numeric
, id61 numeric
, id62 numeric
, verificationdate timestamp
, receiptno varchar(50)
, reconciledate timestamp
, receiptgenerated varchar(50)
);
CREATE VIEW dbo.vw_revenuereport AS SELECT * FROM dbo.revenuereport;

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

-- getPropertyAddress: the site's address lines of a project, else the plot numbers and area of the template proposal,
-- else the numbers of the project's sanctioned plots.
CREATE FUNCTION dbo.getpropertyaddress(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT nullif(concat_ws(', ', field2, field3, field6), '') FROM dbo.b_siteinformation WHERE proposalid = $1 LIMIT 1),
                  (SELECT concat_ws(', ', nullif(p.plotno, ''), nullif(p.ctsno, ''), nullif(p.finalplotno, ''), l.locationname)::varchar
                   FROM dbo.bppmc_templateproposals p LEFT JOIN dbo.record$location l ON l.locationid = p.areacode
                   WHERE p.proposalid = $1 LIMIT 1),
                  (SELECT string_agg(plotno, ', ' ORDER BY plotid) FROM dbo.b_sanctionplots WHERE proposalid = $1)) $$;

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

CREATE FUNCTION dbo.getchallantype(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT challantype FROM dbo.b_proposalchallans WHERE challanid = $1 LIMIT 1 $$;

-- Procedures (set-returning functions). Date arguments are strings (month/day/year); NULL or '' is open.
-- USP_TempJESummaryReport(@PersonID, @Areacode, @frmDt, @ToDt): per area (one code, a comma list, or ''
-- for all), the proposals inwarded in the range whose message was sent to the person, by status
-- (1 in process, 2 rejected, 3 approved).
CREATE FUNCTION dbo.usp_tempjesummaryreport(integer, varchar, varchar, varchar)
RETURNS TABLE(areacode integer, locationname varchar, totalinward bigint, totalinprocess bigint, totalrejected bigint, totalapproved bigint)
LANGUAGE sql STABLE AS $$
  SELECT p.areacode, rl.locationname, count(*), count(*) FILTER (WHERE p.proposalstatus = 1)
    , count(*) FILTER (WHERE p.proposalstatus = 2), count(*) FILTER (WHERE p.proposalstatus = 3)
  FROM dbo.bppmc_templateproposals p LEFT JOIN dbo.record$location rl ON rl.locationid = p.areacode
  WHERE EXISTS (SELECT 1 FROM dbo.message_flow_target t WHERE t.msgid = p.docid AND t.targetid = $1)
    AND (coalesce($2, '') = '' OR p.areacode::text = ANY (string_to_array(replace($2, ' ', ''), ',')))
    AND p.inwarddate >= coalesce(nullif($3, '')::date, '1900-01-01')
    AND p.inwarddate < coalesce(nullif($4, '')::date, localtimestamp::date) + 1
  GROUP BY p.areacode, rl.locationname ORDER BY rl.locationname $$;

-- USP_GetNOCPendencyReport(@frmDt, @ToDt): the proposals inwarded in the range that are still in
-- process (status 1), with the days they have been pending, oldest first.
CREATE FUNCTION dbo.usp_getnocpendencyreport(varchar, varchar)
RETURNS TABLE(proposalid integer, bcpno varchar, inwarddate timestamp, areacode integer, locationname varchar, applicantname varchar, dayspending integer)
LANGUAGE sql STABLE AS $$
  SELECT p.proposalid, p.bcpno, p.inwarddate, p.areacode, rl.locationname, p.applicantname, localtimestamp::date - p.inwarddate::date
  FROM dbo.bppmc_templateproposals p LEFT JOIN dbo.record$location rl ON rl.locationid = p.areacode
  WHERE p.proposalstatus = 1
    AND p.inwarddate >= coalesce(nullif($1, '')::date, '1900-01-01')
    AND p.inwarddate < coalesce(nullif($2, '')::date, localtimestamp::date) + 1
  ORDER BY p.inwarddate, p.proposalid $$;

-- USP_NocPendencyAbstract(@frmDt, @ToDt): the same pending proposals counted per area, by days pending.
CREATE FUNCTION dbo.usp_nocpendencyabstract(varchar, varchar)
RETURNS TABLE(areacode integer, locationname varchar, totalpending bigint, upto30days bigint, days31to60 bigint, above60days bigint)
LANGUAGE sql STABLE AS $$
  SELECT r.areacode, r.locationname, count(*), count(*) FILTER (WHERE r.dayspending <= 30)
    , count(*) FILTER (WHERE r.dayspending BETWEEN 31 AND 60), count(*) FILTER (WHERE r.dayspending > 60)
  FROM dbo.usp_getnocpendencyreport($1, $2) r
  GROUP BY r.areacode, r.locationname ORDER BY r.locationname $$;

-- GetPlotUse: the use of a sanctioned plot (B_SanctionPlots), else the land use of a colony plot.
CREATE FUNCTION dbo.getplotuse(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT plotuse::varchar FROM dbo.b_sanctionplots WHERE plotid = $1 LIMIT 1),
                  (SELECT m.description FROM dbo.bp_colony_plots c JOIN dbo.bp_misc m ON m.id = c.landuse WHERE c.plotid = $1::varchar LIMIT 1)) $$;

CREATE FUNCTION dbo.getbuildinguse(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT buildinguse FROM dbo.b_sanctionbuildinguse WHERE buildinguseid = $1 LIMIT 1 $$;

CREATE FUNCTION dbo.buildingfsi(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT sum(u.fsi) FROM dbo.b_sanctionplots p JOIN dbo.b_sanctionbuildings b ON b.plotid = p.plotid
  JOIN dbo.b_sanctionbuildinguse u ON u.buildingid = b.buildingid WHERE p.proposalid = $1 $$;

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
-- proposals of the period by the state of their message.
-- The dates come as T-SQL strings (a time alone is that time on 1900-01-01).
CREATE FUNCTION dbo.pro_proposalsummary(integer, text, text, integer DEFAULT -1, text DEFAULT '')
RETURNS TABLE(locationid integer, locationname varchar, totalproposals integer, inprocess integer, approved integer, rejected integer)
LANGUAGE sql STABLE AS $$
  SELECT rl.locationid, rl.locationname, count(*)::int, (count(*) FILTER (WHERE m.state = 1))::int
       , (count(*) FILTER (WHERE m.state = 3))::int, (count(*) FILTER (WHERE m.state = 2))::int
  FROM dbo.b_projectdetails bp JOIN dbo.message m ON m.msgid = bp.docid
  JOIN dbo.record$location rl ON rl.locationid = bp.createdofficeid
  WHERE bp.createdofficeid = $1 AND bp.proposaldate BETWEEN $2::timestamp AND $3::timestamp
    AND ($4 = -1 OR bp.proposaltype = $4) AND ($5 = '' OR bp.casetrack = $5)
  GROUP BY rl.locationid, rl.locationname $$;

-- Pro_AreaWisePendency(location, from, to[, proposal type (-1 all)][, case track ('' all)]): the location's
-- proposals of the period still in process (state 1) and the longest wait in days.
CREATE FUNCTION dbo.pro_areawisependency(integer, text, text, integer DEFAULT -1, text DEFAULT '')
RETURNS TABLE(locationid integer, locationname varchar, pendingcases integer, maxpendingdays integer)
LANGUAGE sql STABLE AS $$
  SELECT rl.locationid, rl.locationname, count(*)::int, max(localtimestamp::date - m.startdate::date)
  FROM dbo.b_projectdetails bp JOIN dbo.message m ON m.msgid = bp.docid
  JOIN dbo.record$location rl ON rl.locationid = bp.createdofficeid
  WHERE bp.createdofficeid = $1 AND bp.proposaldate BETWEEN $2::timestamp AND $3::timestamp AND m.state = 1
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

-- GetCaseType: the case type of the proposal (of a project, B_ tables, or of a template proposal), its codes 1 and 2
-- named as Reports.26.vb names them.
CREATE FUNCTION dbo.getcasetype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT CASE c WHEN '1' THEN 'New' WHEN '2' THEN 'Revised' ELSE c END
  FROM (SELECT coalesce((SELECT casetype::varchar FROM dbo.b_projectdetails WHERE proposalid = $1 LIMIT 1),
                        (SELECT casetype FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1)) c) x $$;

CREATE FUNCTION dbo.getproposaltype(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT proposaltype FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1 $$;

CREATE FUNCTION dbo.getproposedproject(integer) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT proposedproject FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1 $$;

CREATE FUNCTION dbo.getcasesubtype(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT casesubtype FROM dbo.bppmc_templateproposals WHERE proposalid = $1 $$;

CREATE FUNCTION dbo.getapplicationtype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT applicationtype FROM dbo.b_projectdetails WHERE proposalid = $1 $$;

CREATE FUNCTION dbo.getprojecttype(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT projecttype FROM dbo.b_projectdetails WHERE proposalid = $1 $$;

-- GetProposalStatus: the status of the proposal in words, from the state of its message (template proposal or project),
-- else from the template proposal's status, coded as the file status of Reports.42.vb.
CREATE FUNCTION dbo.getproposalstatus(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT (CASE coalesce((SELECT m.state FROM dbo.bppmc_templateproposals p JOIN dbo.message m ON m.msgid = p.docid WHERE p.proposalid = $1 LIMIT 1),
                        (SELECT proposalstatus FROM dbo.bppmc_templateproposals WHERE proposalid = $1 LIMIT 1),
                        (SELECT m.state FROM dbo.b_projectdetails p JOIN dbo.message m ON m.msgid = p.docid WHERE p.proposalid = $1 LIMIT 1))
    WHEN 1 THEN 'In Process' WHEN 2 THEN 'Rejected' WHEN 4 THEN 'In Process' WHEN 3 THEN 'Approved'
    WHEN 5 THEN 'Draft Approval' WHEN 6 THEN 'Rejected' WHEN 8 THEN 'In Process' ELSE 'NA' END)::varchar $$;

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

-- getNoOfFloors: the number of floors above ground of the proposal's sanctioned buildings, else getNoOfFloorsCount,
-- as text (callers set it beside text such as 'G+2').
CREATE FUNCTION dbo.getnooffloors(integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT coalesce(nullif((SELECT count(DISTINCT (f.unitid, f.floorno))::int FROM dbo.bppmc_prevsanctiondata s
                          JOIN dbo.bppmc_sanctionbuildingflr f ON f.prevsanctionid = s.prevsanctionid
                          WHERE s.proposalid = $1 AND f.floorno >= 0), 0), dbo.getnooffloorscount($1))::varchar $$;

CREATE FUNCTION dbo.getflatscount(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT sum(f.noofunits)::int FROM dbo.b_sanctionplots p JOIN dbo.b_sanctionbuildings b ON b.plotid = p.plotid
  JOIN dbo.b_sanctionbuildinguse u ON u.buildingid = b.buildingid JOIN dbo.b_sanctionfloors f ON f.buildinguseid = u.buildinguseid
  WHERE p.proposalid = $1 $$;

-- getNoOfFlats: the flats of the proposal's sanctioned floors (B_ tables), else of its BPTMC building details.
CREATE FUNCTION dbo.getnoofflats(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT coalesce(dbo.getflatscount($1), (SELECT sum(d.noofflats)::integer FROM dbo.bptmc_buildinghead h
                  JOIN dbo.bptmc_buildingdetails d ON d.buildingheadid = h.buildingheadid WHERE h.proposalid = $1)) $$;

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

CREATE FUNCTION dbo.getflatdetail(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT sum(noofunits)::int FROM dbo.b_sanctionfloors WHERE floorid = $1 $$;

CREATE FUNCTION dbo.getfloorarea(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT sum(f.slabarea) FROM dbo.b_sanctionplots p JOIN dbo.b_sanctionbuildings b ON b.plotid = p.plotid
  JOIN dbo.b_sanctionbuildinguse u ON u.buildingid = b.buildingid JOIN dbo.b_sanctionfloors f ON f.buildinguseid = u.buildinguseid
  WHERE p.proposalid = $1 $$;

-- MyFunc: the paid challan amounts per budget head, of template proposals (BPTMC) and of projects (B_), in six
-- periods given as (from, to) date pairs: one row a paid line of the periods, with its Amount, the head's sum in
-- each period (MonthYearN), BudgetHead the parent head's description (the head's own at the top) and the
-- proposal's filter columns.
CREATE FUNCTION dbo.myfunc(timestamp, timestamp, timestamp, timestamp, timestamp, timestamp,
                           timestamp, timestamp, timestamp, timestamp, timestamp, timestamp)
RETURNS TABLE (budgetid integer, description varchar, amount numeric, monthyear1 numeric, monthyear2 numeric,
  monthyear3 numeric, monthyear4 numeric, monthyear5 numeric, monthyear6 numeric, budgethead varchar,
  proposedproject varchar, projecttype varchar, casetype varchar, proposaltype varchar, applicationtype varchar,
  plotarea numeric, areacode integer, casetrack varchar)
LANGUAGE sql STABLE AS $$
  WITH paid AS (
    SELECT a.id, a.description, coalesce(h.description, a.description) AS head, cb.amount, bt.verificationdate AS paidon,
           p.proposedproject, NULL::varchar AS projecttype, p.casetype, p.proposaltype, NULL::varchar AS applicationtype,
           p.plotarea, p.areacode, p.casetrack
    FROM dbo.bptmc_challanbudgetdetails cb
    JOIN dbo.bptmc_budgetmaster a ON a.id = cb.budgetid
    LEFT JOIN dbo.bptmc_budgetmaster h ON h.id = a.parentid
    JOIN dbo.bptmc_templatechallan bt ON bt.challanid = cb.challanid AND bt.challanstatus = 1
    LEFT JOIN dbo.bppmc_templateproposals p ON p.proposalid = bt.proposalid
    UNION ALL
    SELECT a.id, a.description, coalesce(h.description, a.description), ch.amountbyauthority, r.paymentdate,
           NULL, d.projecttype, d.casetype, NULL, d.applicationtype, NULL, NULL, NULL
    FROM dbo.b_proposalchallanheads ch
    JOIN dbo.b_mstbudgetheads a ON a.id = ch.budgetid
    LEFT JOIN dbo.b_mstbudgetheads h ON h.id = a.parentid
    JOIN dbo.b_proposalchallans c ON c.challanid = ch.challanid AND c.paymentstatus = 1
    JOIN dbo.b_proposalchallanreceipt r ON r.challanid = c.challanid
    LEFT JOIN dbo.b_projectdetails d ON d.proposalid = c.proposalid),
  x AS (SELECT paid.*, CASE
      WHEN paidon::date BETWEEN $1::date AND $2::date THEN 1 WHEN paidon::date BETWEEN $3::date AND $4::date THEN 2
      WHEN paidon::date BETWEEN $5::date AND $6::date THEN 3 WHEN paidon::date BETWEEN $7::date AND $8::date THEN 4
      WHEN paidon::date BETWEEN $9::date AND $10::date THEN 5 WHEN paidon::date BETWEEN $11::date AND $12::date THEN 6 END AS n
    FROM paid)
  SELECT id, description, amount, sum(amount) FILTER (WHERE n = 1) OVER w, sum(amount) FILTER (WHERE n = 2) OVER w,
         sum(amount) FILTER (WHERE n = 3) OVER w, sum(amount) FILTER (WHERE n = 4) OVER w, sum(amount) FILTER (WHERE n = 5) OVER w,
         sum(amount) FILTER (WHERE n = 6) OVER w, head, proposedproject, projecttype, casetype, proposaltype, applicationtype,
         plotarea, areacode, casetrack
  FROM x WHERE n IS NOT NULL WINDOW w AS (PARTITION BY id) $$;

-- MyFuncForYear: as MyFunc, each period widened to the whole years from its from-date to its to-date.
CREATE FUNCTION dbo.myfuncforyear(timestamp, timestamp, timestamp, timestamp, timestamp, timestamp,
                                  timestamp, timestamp, timestamp, timestamp, timestamp, timestamp)
RETURNS TABLE (budgetid integer, description varchar, amount numeric, monthyear1 numeric, monthyear2 numeric,
  monthyear3 numeric, monthyear4 numeric, monthyear5 numeric, monthyear6 numeric, budgethead varchar,
  proposedproject varchar, projecttype varchar, casetype varchar, proposaltype varchar, applicationtype varchar,
  plotarea numeric, areacode integer, casetrack varchar)
LANGUAGE sql STABLE AS $$
  SELECT * FROM dbo.myfunc(
    date_trunc('year', $1), date_trunc('year', $2) + interval '1 year - 1 day',
    date_trunc('year', $3), date_trunc('year', $4) + interval '1 year - 1 day',
    date_trunc('year', $5), date_trunc('year', $6) + interval '1 year - 1 day',
    date_trunc('year', $7), date_trunc('year', $8) + interval '1 year - 1 day',
    date_trunc('year', $9), date_trunc('year', $10) + interval '1 year - 1 day',
    date_trunc('year', $11), date_trunc('year', $12) + interval '1 year - 1 day') $$;

-- getBasment: 1 when a sanctioned building of the proposal has a floor below ground (a negative floor number), else 0.
CREATE FUNCTION dbo.getbasment(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN EXISTS (SELECT 1 FROM dbo.bppmc_prevsanctiondata s
    JOIN dbo.bppmc_sanctionbuildingflr f ON f.prevsanctionid = s.prevsanctionid
    WHERE s.proposalid = $1 AND f.floorno < 0) THEN 1 ELSE 0 END $$;

-- getMaxBuldHeight: the greatest height among the proposal's sanctioned buildings (template sanction data, B_ tables
-- or BPTMC building details).
CREATE FUNCTION dbo.getmaxbuldheight(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT max(f.buildingheight) FROM dbo.bppmc_prevsanctiondata s
                   JOIN dbo.bppmc_sanctionbuildingflr f ON f.prevsanctionid = s.prevsanctionid WHERE s.proposalid = $1),
                  (SELECT max(b.buildingheight) FROM dbo.b_sanctionplots p JOIN dbo.b_sanctionbuildings b ON b.plotid = p.plotid
                   WHERE p.proposalid = $1),
                  (SELECT max(d.buildingheight) FROM dbo.bptmc_buildinghead h
                   JOIN dbo.bptmc_buildingdetails d ON d.buildingheadid = h.buildingheadid WHERE h.proposalid = $1)) $$;

CREATE FUNCTION dbo.getmaxbuldingheight(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT dbo.getmaxbuldheight($1) $$;

-- GetFilePosition: where the file is: the officer of the flow's target while the flow is not sent on (no outward
-- date, or 1900), else the officer of the message's latest target; named by designation, else by the officer's name.
CREATE FUNCTION dbo.getfileposition(integer, integer, integer, timestamp) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT coalesce(d.designationname, replace(p.name, '$', ' '))
  FROM dbo.person p LEFT JOIN dbo.designation d ON d.designationid = p.designid
  WHERE p.postid = CASE WHEN $4 IS NULL OR extract(year FROM $4) = 1900 THEN $3
    ELSE (SELECT mt.targetpostid FROM dbo.message_flow_target mt WHERE mt.msgid = $1 ORDER BY mt.flowid DESC LIMIT 1) END
  ORDER BY p.personid LIMIT 1 $$;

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

-- getNoOfFloorsCount: the number of floors of the proposal's sanctioned buildings (B_ tables: each floor listed under
-- its building or one of the building's uses), else the most floors of its building details (BPTMC), else 0.
CREATE FUNCTION dbo.getnooffloorscount(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT coalesce(nullif((SELECT count(DISTINCT f.floorid)::int FROM dbo.b_sanctionplots p JOIN dbo.b_sanctionbuildings b ON b.plotid = p.plotid
                          JOIN dbo.b_sanctionfloors f ON f.buildingid = b.buildingid
                            OR f.buildinguseid IN (SELECT u.buildinguseid FROM dbo.b_sanctionbuildinguse u WHERE u.buildingid = b.buildingid)
                          WHERE p.proposalid = $1), 0),
                  (SELECT max(d.nooffloors) FROM dbo.bptmc_buildinghead h
                   JOIN dbo.bptmc_buildingdetails d ON d.buildingheadid = h.buildingheadid WHERE h.proposalid = $1), 0) $$;

-- getTotalSlabArea: the slab areas of all floors of one building (unit) added up.
CREATE FUNCTION dbo.gettotalslabarea(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT sum(slabarea) FROM dbo.bppmc_sanctionbuildingflr WHERE unitid = $1 $$;

-- GetAllWeeksInMonth: per week of the month (days 1-7 are week 1) of the inward date, the files inwarded
-- between the two dates (vw_DCRCell), those whose drawing was not in format and those pre-formatted.
CREATE FUNCTION dbo.getallweeksinmonth(timestamp, timestamp)
RETURNS TABLE (week integer, total integer, notcheck integer, correct integer) LANGUAGE sql STABLE AS $$
  SELECT (extract(day FROM inwarddate)::int - 1) / 7 + 1, totalinward, dwgnotinformat,
         CASE preformat WHEN 1 THEN totalinward ELSE 0 END
  FROM dbo.vw_dcrcell WHERE inwarddate BETWEEN $1 AND $2 + interval '1 day' - interval '1 ms' $$;

-- GetAllApprovalInMonth: per week of the month of the inward date, the files inwarded between the two dates
-- (vwSancSummBeforeAutoRej): total, scrutiny not done, passed and failed in rules, scrutiny pending.
CREATE FUNCTION dbo.getallapprovalinmonth(timestamp, timestamp)
RETURNS TABLE (week integer, total integer, scrutinycannotdone integer, passinrules integer, failedinrules integer, scrutinypending integer)
LANGUAGE sql STABLE AS $$
  SELECT (extract(day FROM inwarddate)::int - 1) / 7 + 1, totrec, scrntdn, passinrules, failedinrules, scrpending
  FROM dbo.vwsancsummbeforeautorej WHERE inwarddate BETWEEN $1 AND $2 + interval '1 day' - interval '1 ms' $$;

-- LastAttacthedDwg: days from the last drawing (.DWG) attached to the message to its approval date, or to
-- today while it is not approved (no date or 1900-01-01); NULL when no drawing is attached. The message
-- subtype is the caller's message's and does not change the count.
CREATE FUNCTION dbo.lastattactheddwg(integer, timestamp, integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT datediff('day', max(attachedon), coalesce(nullif($2, '1900-01-01'), getdate()))
  FROM dbo.message_flow_attachments WHERE msgid = $1 AND upper(attachedfilename) LIKE '%.DWG' $$;

-- getTotalBUArea: the total built-up area of the proposal's sanction data.
CREATE FUNCTION dbo.gettotalbuarea(integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(totalbuilduparea), 0) FROM dbo.bppmc_prevsanctiondata WHERE proposalid = $1 $$;

-- getNoOfTenaments: the number of tenements sanctioned for the proposal.
CREATE FUNCTION dbo.getnooftenaments(integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(tenaments), 0)::int FROM dbo.bppmc_templatesanctions WHERE proposalid = $1 $$;

-- Procedures (set-returning functions).
-- sp_FileStatus: the proposals inwarded between the two dates (to the end of the second day) with the given
-- proposal status (0: all), with their case number, status and approval date.
CREATE FUNCTION dbo.sp_filestatus(timestamp, timestamp, integer)
RETURNS TABLE (proposalid integer, caseno varchar, inwarddate timestamp, proposalstatus integer, status varchar, approvaldate timestamp)
LANGUAGE sql STABLE AS $$
  SELECT p.proposalid, coalesce(nullif(p.bcpno, ''), p.tempno), p.inwarddate, p.proposalstatus,
         (CASE p.proposalstatus WHEN 1 THEN 'In Process' WHEN 2 THEN 'Rejected' WHEN 3 THEN 'Approved' ELSE '-' END)::varchar,
         p.approvaldate
  FROM dbo.bppmc_templateproposals p
  WHERE p.inwarddate >= $1 AND p.inwarddate < date_trunc('day', $2) + interval '1 day' AND ($3 = 0 OR p.proposalstatus = $3)
  ORDER BY p.inwarddate, p.proposalid $$;
