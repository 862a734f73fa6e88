// Adds the sheet's rows (the page's global geojson) to the map, zooms to them, and shows a
// row's columns when its point is clicked. initMap calls ShowFeatures once the map exists.
function ShowFeatures() {
    if (!geojson) return;
    map.data.addGeoJson(geojson);
    map.data.forEach(function (f) {
        f.getGeometry().forEachLatLng(function (l) { content.extend(l); });
    });
    map.data.addListener('click', function (e) {
        var div = document.createElement('div');
        e.feature.forEachProperty(function (value, name) {
            div.appendChild(document.createElement('div')).textContent = name + ': ' + value;
        });
        info.setContent(div);
        info.setPosition(e.latLng);
        info.open(map);
    });
    ZoomToContent();
}
