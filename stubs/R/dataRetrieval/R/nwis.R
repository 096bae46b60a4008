# Stand-in for the dataRetrieval functions the plug-in calls (readNWISInfo, readNWISdv).
# The web service can't be reached here: each gage is a file <site>.csv in the folder named by the
# environment variable NWIS_DATA_DIR. Its first line is "drain_area_va,<square miles>"; every other
# line is "<yyyy-mm-dd>,<daily mean flow in cfs>" (NA for a missing value).

nwisFile <- function(siteNumber) {
  dir <- Sys.getenv("NWIS_DATA_DIR")
  if (dir == "") stop("NWIS_DATA_DIR is not set")
  f <- file.path(dir, paste0(siteNumber, ".csv"))
  if (!file.exists(f)) stop(paste("no data for site", siteNumber))
  readLines(f)
}

readNWISInfo <- function(siteNumber, parameterCd, interactive = TRUE) {
  first <- strsplit(nwisFile(siteNumber)[1], ",")[[1]]
  data.frame(site_no = as.character(siteNumber), drain_area_va = as.numeric(first[2]),
             stringsAsFactors = FALSE)
}

readNWISdv <- function(siteNumbers, parameterCd, startDate = "", endDate = "", statCd = "00003") {
  rows <- read.csv(text = nwisFile(siteNumbers)[-1], header = FALSE, col.names = c("Date", "Flow"),
                   colClasses = c("character", "character"), na.strings = "NA")
  dates <- as.Date(rows$Date)
  keep <- rep(TRUE, length(dates))
  if (startDate != "") keep <- keep & dates >= as.Date(startDate)
  if (endDate != "") keep <- keep & dates <= as.Date(endDate)
  col <- paste0("X_", parameterCd, "_", statCd)
  out <- data.frame(agency_cd = "USGS", site_no = as.character(siteNumbers), Date = dates[keep],
                    stringsAsFactors = FALSE)
  out[[col]] <- as.numeric(rows$Flow[keep])
  out[[paste0(col, "_cd")]] <- "A"
  out
}
